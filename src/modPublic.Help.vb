' Fills web lookup controls (DataGrid, DropDownList or ListBox) with rows from stored procedures
' covering putaway locations, suppliers, purchase orders and their lines, sales orders, receipts
' and customers. Each grid method follows the same path: it opens an ODBC connection with
' OpenConnection, packs the search values into a positional sp_Parms array, builds an empty table
' from a heading array with Create_HelpTable and unbinds the grid. It then copies each DBQuery
' reader row into the table and closes the connection in Finally. Every grid method also stores
' its table in the module-level ghelpTable before binding, so that variable always holds the rows
' of the last grid lookup. The list-control methods skip the table and add one code per row
' straight into the control. An exception raised inside the Try is caught and ignored, so a failed
' query looks the same as a query with no rows.
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Data.SqlClient
Imports System.Web.UI
Partial Module modPublic

#Region "Help"
    ''' <summary>
    ''' Shows candidate putaway locations for an item in the grid and returns True only when at
    ''' least one location row was read. An empty result, or a query that throws, still binds an
    ''' empty table and returns False.
    ''' </summary>
    Public Function Help_ReceiptLocation(ByVal grd As DataGrid, ByVal Client As String, ByVal location As String, ByVal item As String, ByVal warehouse As String, ByVal grade As String, ByVal iPage As Integer, ByVal Connect As String) As Boolean
        Dim Connection As Odbc.OdbcConnection = OpenConnection(Connect)
        Dim reader As Odbc.OdbcDataReader
        Dim ldt As DataTable
        Dim ldr As DataRow
        ' The parameters are sent by position, so the array order matters: client, item,
        ' warehouse, location, grade. This differs from the order of the method's own arguments,
        ' where location comes before item.
        Dim ArrParam(4) As sp_Parms
        ArrParam(0) = New sp_Parms(Client, 50)
        ArrParam(1) = New sp_Parms(item, 50)
        ArrParam(2) = New sp_Parms(warehouse, 50)
        ArrParam(3) = New sp_Parms(location, 50)
        ArrParam(4) = New sp_Parms(grade, 50)
        ' The number and order of these headings fix the table's columns, and the ldr indexes
        ' below must match them. For example, index 4 is "Multi SKU" and index 7 is "Pallet
        ' Count".
        Dim arrHeading() As String = {"Location", "Zone", "Bonded", "Status", "Multi SKU", "SKU Count", "Pallet Unit", "Pallet Count"}
        ldt = Create_HelpTable(arrHeading)
        ' Unbinding and setting SelectedIndex to -1 before the query keeps an earlier selection
        ' from pointing at a row in the new result.
        grd.DataSource = Nothing
        grd.SelectedIndex = -1
        grd.DataBind()
        Try
            reader = DBQuery(Connection, "get_item_putaway_location ", ArrParam, CommandType.StoredProcedure)
            If Not reader Is Nothing Then
                If reader.HasRows Then
                    While reader.Read
                        ldr = ldt.NewRow()
                        ldr(0) = FieldToString(reader("location"))
                        ldr(1) = FieldToString(reader("zone"))
                        ldr(2) = FieldToString(reader("bonded"))
                        ldr(3) = FieldToString(reader("status"))
                        ' The four count and flag columns are converted with FieldToInteger, while
                        ' the first four columns stay as text.
                        ldr(4) = FieldToInteger(reader("multi_sku"))
                        ldr(5) = FieldToInteger(reader("sku_count"))
                        ldr(6) = FieldToInteger(reader("pallet_unit"))
                        ldr(7) = FieldToInteger(reader("pallet_count"))
                        ldt.Rows.Add(ldr)
                    End While
                End If
                ' The reader is closed only when the loop finishes normally. The connection itself
                ' is released in Finally either way.
                reader.Close()
            End If
        Catch ex As Exception
        Finally
            ' Finally runs after a swallowed exception too. The caller then gets whatever rows
            ' were added before the failure, possibly none.
            If Not Connection Is Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try
        ' ghelpTable is replaced even when the table is empty, so it never keeps rows from an
        ' earlier lookup.
        ghelpTable = ldt
        grd.DataSource = ldt
        ' The page index is set before DataBind so the grid renders that zero-based page of the
        ' new rows.
        grd.CurrentPageIndex = iPage
        grd.DataBind()
        grd.Visible = True
        Return (ldt.Rows.Count > 0)
    End Function
    ''' <summary>
    ''' Looks up suppliers matching the supplier text for a client and binds code and name to the
    ''' grid. Returns True when any row came back.
    ''' </summary>
    Public Function Help_SupplierCode(ByVal grd As DataGrid, ByVal Client As String, ByVal supplier As String, ByVal iPage As Integer, ByVal Connect As String) As Boolean
        Dim Connection As Odbc.OdbcConnection = OpenConnection(Connect)
        Dim reader As Odbc.OdbcDataReader
        Dim ldt As DataTable
        Dim ldr As DataRow
        Dim ArrParam(2) As sp_Parms
        ArrParam(0) = New sp_Parms(Client, 50)
        ArrParam(1) = New sp_Parms(supplier, 50)
        ' The third parameter is always the literal "APPROVED". Callers cannot widen the search to
        ' other supplier states through this method.
        ArrParam(2) = New sp_Parms("APPROVED", 50)
        Dim arrHeading() As String = {"Supplier", "Supplier Name"}
        ldt = Create_HelpTable(arrHeading)
        grd.DataSource = Nothing
        grd.SelectedIndex = -1
        grd.DataBind()
        Try
            reader = DBQuery(Connection, "supplier_code_get ", ArrParam, CommandType.StoredProcedure)
            If Not reader Is Nothing Then
                If reader.HasRows Then
                    While reader.Read
                        ldr = ldt.NewRow()
                        ldr(0) = FieldToString(reader("supplier"))
                        ldr(1) = FieldToString(reader("supplier_name"))
                        ldt.Rows.Add(ldr)
                    End While
                End If
                reader.Close()
            End If
        Catch ex As Exception
        Finally
            If Not Connection Is Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try
        ghelpTable = ldt
        grd.DataSource = ldt
        grd.CurrentPageIndex = iPage
        grd.DataBind()
        grd.Visible = True
        Return (ldt.Rows.Count > 0)
    End Function

    ''' <summary>
    ''' Lists purchase orders for a client and order text in the grid. The caller's Status goes to
    ''' the procedure unchanged, unlike the overload below, which translates it.
    ''' </summary>
    Function Help_PurchaseOrder(ByVal grd As DataGrid, ByVal Client As String, ByVal Order As String, ByVal Status As String, ByVal iPage As Integer, ByVal Connect As String) As Boolean
        Dim Connection As Odbc.OdbcConnection = OpenConnection(Connect)
        Dim reader As Odbc.OdbcDataReader
        Dim ldt As DataTable
        Dim ldr As DataRow
        Dim ArrParam(2) As sp_Parms
        ArrParam(0) = New sp_Parms(Client, 50)
        ArrParam(1) = New sp_Parms(Order, 50)
        ArrParam(2) = New sp_Parms(Status, 50)
        Dim arrHeading() As String = {"Order No", "Reference", "Create Date", "Supplier", "Letter of Credit", "Status"}
        ldt = Create_HelpTable(arrHeading)
        grd.DataSource = Nothing
        grd.SelectedIndex = -1
        grd.DataBind()
        Try
            reader = DBQuery(Connection, "get_po_info ", ArrParam, CommandType.StoredProcedure)
            If Not reader Is Nothing Then
                If reader.HasRows Then
                    While reader.Read
                        ldr = ldt.NewRow()
                        ldr(0) = FieldToString(reader("order_no"))
                        ldr(1) = FieldToString(reader("reference_no"))
                        ldr(2) = FieldToString(reader("create_date"))
                        ldr(3) = FieldToString(reader("supplier_name"))
                        ' The letter of credit value is formatted with FieldToDate, while
                        ' create_date in the column before it is copied as plain text.
                        ldr(4) = FieldToDate(reader("letter_of_credit"))
                        ldr(5) = FieldToString(reader("status"))
                        ldt.Rows.Add(ldr)
                    End While
                End If
                reader.Close()
            End If
        Catch ex As Exception
        Finally
            If Not Connection Is Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try
        ghelpTable = ldt
        grd.DataSource = ldt
        grd.CurrentPageIndex = iPage
        grd.DataBind()
        grd.Visible = True
        Return (ldt.Rows.Count > 0)
    End Function

    ''' <summary>
    ''' Lists purchase orders filtered by order number, reference and a status code, using a
    ''' different procedure from the overload above. Its grid adds a Client column.
    ''' </summary>
    Function Help_PurchaseOrder(ByVal grd As DataGrid, ByVal Client As String, ByVal Order As String, ByVal Ref As String, ByVal Status As String, ByVal iPage As Integer, ByVal Connect As String) As Boolean
        Dim Connection As Odbc.OdbcConnection = OpenConnection(Connect)
        Dim reader As Odbc.OdbcDataReader
        Dim ldt As DataTable
        Dim ldr As DataRow
        ' Only the code "D" becomes "DATA ENTRY". Every other value, including a full status name
        ' such as "APPROVED", is sent as an empty string. IIf evaluates both branches, but here
        ' both are literals.
        Dim lstatus As String = IIf(Status = "D", "DATA ENTRY", "")
        Dim ArrParam(3) As sp_Parms
        ArrParam(0) = New sp_Parms(Client, 50)
        ArrParam(1) = New sp_Parms(Order, 50)
        ArrParam(2) = New sp_Parms(Ref, 50)
        ArrParam(3) = New sp_Parms(lstatus, 50)
        Dim arrHeading() As String = {"Order No", "Client", "Reference", "Supplier", "Create Date", "Status"}
        ldt = Create_HelpTable(arrHeading)
        grd.DataSource = Nothing
        grd.SelectedIndex = -1
        grd.DataBind()
        Try
            reader = DBQuery(Connection, "get_purchase_orders ", ArrParam, CommandType.StoredProcedure)
            If Not reader Is Nothing Then
                If reader.HasRows Then
                    While reader.Read
                        ldr = ldt.NewRow()
                        ldr(0) = FieldToString(reader("order_no"))
                        ldr(1) = FieldToString(reader("client"))
                        ldr(2) = FieldToString(reader("reference_no"))
                        ldr(3) = FieldToString(reader("supplier_name"))
                        ldr(4) = FieldToDate(reader("create_date"))
                        ldr(5) = FieldToString(reader("status"))
                        ldt.Rows.Add(ldr)
                    End While
                End If
                reader.Close()
            End If
        Catch ex As Exception
        Finally
            If Not Connection Is Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try
        ghelpTable = ldt
        grd.DataSource = ldt
        grd.CurrentPageIndex = iPage
        grd.DataBind()
        grd.Visible = True
        Return (ldt.Rows.Count > 0)
    End Function

    ''' <summary>
    ''' Lists the lines of one purchase order with the quantity still outstanding, plus grade, lot,
    ''' batch, dates and item attributes. Returns True when the order has any lines.
    ''' </summary>
    Function Help_PurchasedItems(ByVal grd As DataGrid, ByVal Client As String, ByVal PO As String, ByVal iPage As Integer, ByVal Connect As String) As Boolean
        Dim Connection As Odbc.OdbcConnection = OpenConnection(Connect)
        Dim reader As Odbc.OdbcDataReader
        Dim ldt As DataTable
        Dim ldr As DataRow
        Dim arrHeading() As String = {"Line", "Item No.", "UOM", "Qty", "Grade", "Lot", "Batch", "Expiry", "Mfg Date", "Class", "Size", "Color"}
        ldt = Create_HelpTable(arrHeading)
        grd.DataSource = Nothing
        grd.SelectedIndex = -1
        grd.DataBind()
        ' The parameter array is built after the grid is unbound. Nothing here depends on that
        ' order, because the parameters are only read by DBQuery.
        Dim ArrParam(1) As sp_Parms
        ArrParam(0) = New sp_Parms(Client, 50)
        ArrParam(1) = New sp_Parms(PO, 50)
        Try
            reader = DBQuery(Connection, "get_po_detail ", ArrParam, CommandType.StoredProcedure)
            If Not reader Is Nothing Then
                If reader.HasRows Then
                    While reader.Read
                        ldr = ldt.NewRow()
                        ldr(0) = FieldToString(reader("line_no"))
                        ldr(1) = FieldToString(reader("item_no"))
                        ldr(2) = FieldToString(reader("uom"))
                        ' The quantity shown is what remains to receive, ordered minus received,
                        ' stored as text. For example, qty 100 and qty_received 40 give "60". An
                        ' over-received line such as 10 and 12 gives "-2".
                        ldr(3) = CStr(FieldToNumber(reader("qty")) - FieldToNumber(reader("qty_received")))
                        ldr(4) = FieldToString(reader("grade"))
                        ldr(5) = FieldToString(reader("lot"))
                        ldr(6) = FieldToString(reader("batch"))
                        ' Expiry and production dates pass through FieldToDate, so their text form
                        ' comes from that helper rather than from the reader.
                        ldr(7) = FieldToDate(reader("expiry_date"))
                        ldr(8) = FieldToDate(reader("prod_date"))
                        ldr(9) = FieldToString(reader("item_class"))
                        ldr(10) = FieldToString(reader("item_size"))
                        ldr(11) = FieldToString(reader("item_color"))
                        ldt.Rows.Add(ldr)
                    End While
                End If
                reader.Close()
            End If
        Catch ex As Exception
        Finally
            If Not Connection Is Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try
        ghelpTable = ldt
        grd.DataSource = ldt
        grd.CurrentPageIndex = iPage
        grd.DataBind()
        grd.Visible = True
        Return (ldt.Rows.Count > 0)
    End Function

    ''' <summary>
    ''' Lists sales orders for a client, customer and order text in the grid, showing order number,
    ''' status and reference. As with the purchase order overload, only "D" maps to "DATA ENTRY" and
    ''' every other status is sent as an empty string.
    ''' </summary>
    Public Function Help_SalesOrder(ByVal grd As DataGrid, ByVal Client As String, ByVal Customer As String, ByVal Order As String, ByVal Status As String, ByVal iPage As Integer, ByVal Connect As String) As Boolean
        Dim Connection As Odbc.OdbcConnection = OpenConnection(Connect)
        Dim reader As Odbc.OdbcDataReader
        Dim ldt As DataTable
        Dim ldr As DataRow
        Dim storedProcedureName As String
        Dim lstatus As String = IIf(Status = "D", "DATA ENTRY", "")
        ' All three Help_SalesOrder overloads call this same procedure with the same six-parameter
        ' layout. They differ only in how Status is translated and in where the rows go.
        storedProcedureName = "get_sales_order2 "
        Dim ArrParam(5) As sp_Parms
        ArrParam(0) = New sp_Parms(Client, 50)
        ' The customer parameter is given length 80, while every other parameter in this module
        ' uses 50.
        ArrParam(1) = New sp_Parms(Customer, 80)
        ArrParam(2) = New sp_Parms(Order, 50)
        ' Parameters four and five are always sent empty from every sales order overload, so
        ' callers have no way to set them.
        ArrParam(3) = New sp_Parms("", 50)
        ArrParam(4) = New sp_Parms("", 50)
        ArrParam(5) = New sp_Parms(lstatus, 50)
        Dim arrHeading() As String = {"Order No", "Status", "Reference No"}
        ldt = Create_HelpTable(arrHeading)
        grd.DataSource = Nothing
        grd.SelectedIndex = -1
        grd.DataBind()
        Try
            reader = DBQuery(Connection, storedProcedureName, ArrParam, CommandType.StoredProcedure)
            If Not reader Is Nothing Then
                If reader.HasRows Then
                    While reader.Read
                        ldr = ldt.NewRow()
                        ldr(0) = FieldToString(reader("order_no"))
                        ldr(1) = FieldToString(reader("status"))
                        ldr(2) = FieldToString(reader("reference_no"))
                        ldt.Rows.Add(ldr)
                    End While
                End If
                reader.Close()
            End If
        Catch ex As Exception
        Finally
            If Not Connection Is Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try
        ghelpTable = ldt
        grd.DataSource = ldt
        grd.CurrentPageIndex = iPage
        grd.DataBind()
        grd.Visible = True
        Return (ldt.Rows.Count > 0)
    End Function


    ''' <summary>
    ''' Fills a drop-down with matching sales order numbers and returns nothing. Here a status other
    ''' than "D" is passed through unchanged. For example, "C" is sent as "C", whereas the grid
    ''' overload would send "".
    ''' </summary>
    Sub Help_SalesOrder(ByVal lstBox As DropDownList, ByVal Client As String, ByVal Customer As String, ByVal Order As String, ByVal Status As String, ByVal Connect As String)
        Dim Connection As Odbc.OdbcConnection = OpenConnection(Connect)
        Dim reader As Odbc.OdbcDataReader
        Dim storedProcedureName As String
        Dim lstatus As String = IIf(Status = "D", "DATA ENTRY", Status)
        storedProcedureName = "get_sales_order2 "
        Dim ArrParam(5) As sp_Parms
        ArrParam(0) = New sp_Parms(Client, 50)
        ArrParam(1) = New sp_Parms(Customer, 80)
        ArrParam(2) = New sp_Parms(Order, 50)
        ArrParam(3) = New sp_Parms("", 50)
        ArrParam(4) = New sp_Parms("", 50)
        ArrParam(5) = New sp_Parms(lstatus, 50)
        lstBox.Items.Clear()
        ' A blank first entry is added before the query, so the list is never empty and a failed
        ' query leaves only that entry.
        lstBox.Items.Add("")
        Try
            reader = DBQuery(Connection, storedProcedureName, ArrParam, CommandType.StoredProcedure)
            If Not reader Is Nothing Then
                If reader.HasRows Then
                    While reader.Read
                        lstBox.Items.Add(FieldToString(reader("order_no")))
                    End While
                End If
                reader.Close()
            End If
        Catch ex As Exception
        Finally
            If Not Connection Is Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fills a list box with matching sales order numbers and returns True when at least one was
    ''' added. No blank entry is inserted here, so the count reflects real orders only.
    ''' </summary>
    Function Help_SalesOrder(ByVal lstBox As ListBox, ByVal Client As String, ByVal Customer As String, ByVal Order As String, ByVal Status As String, ByVal Connect As String) As Boolean
        Dim Connection As Odbc.OdbcConnection = OpenConnection(Connect)
        Dim reader As Odbc.OdbcDataReader
        Dim storedProcedureName As String
        Dim lstatus As String = IIf(Status = "D", "DATA ENTRY", Status)
        storedProcedureName = "get_sales_order2 "
        Dim ArrParam(5) As sp_Parms
        ArrParam(0) = New sp_Parms(Client, 50)
        ArrParam(1) = New sp_Parms(Customer, 80)
        ArrParam(2) = New sp_Parms(Order, 50)
        ArrParam(3) = New sp_Parms("", 50)
        ArrParam(4) = New sp_Parms("", 50)
        ArrParam(5) = New sp_Parms(lstatus, 50)
        lstBox.Items.Clear()
        Try
            reader = DBQuery(Connection, storedProcedureName, ArrParam, CommandType.StoredProcedure)
            If Not reader Is Nothing Then
                If reader.HasRows Then
                    While reader.Read
                        lstBox.Items.Add(FieldToString(reader("order_no")))
                    End While
                End If
                reader.Close()
            End If
        Catch ex As Exception
        Finally
            If Not Connection Is Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try
        ' After a swallowed exception, the count covers only the orders added before the failure.
        Return (lstBox.Items.Count > 0)
    End Function

    ''' <summary>
    ''' Lists receipts for a client and order text in the grid, showing receipt number, document
    ''' reference, date, supplier and PO number. Status maps "D" to "DATA ENTRY" and everything else
    ''' to an empty string.
    ''' </summary>
    Function Help_Receipts(ByVal grd As DataGrid, ByVal Client As String, ByVal Order As String, ByVal Status As String, ByVal iPage As Integer, ByVal Connect As String) As Boolean
        Dim Connection As Odbc.OdbcConnection = OpenConnection(Connect)
        Dim reader As Odbc.OdbcDataReader
        Dim ldt As DataTable
        Dim ldr As DataRow
        Dim lstatus As String = IIf(Status = "D", "DATA ENTRY", "")
        Dim ArrParam(2) As sp_Parms
        ArrParam(0) = New sp_Parms(Client, 50)
        ArrParam(1) = New sp_Parms(Order, 50)
        ArrParam(2) = New sp_Parms(lstatus, 50)
        Dim arrHeading() As String = {"Receipt #", "Doc Reference", "Date", "Supplier", "PO #"}
        ldt = Create_HelpTable(arrHeading)
        grd.DataSource = Nothing
        grd.SelectedIndex = -1
        grd.DataBind()
        Try
            reader = DBQuery(Connection, "receipt_number_get ", ArrParam, CommandType.StoredProcedure)
            If Not reader Is Nothing Then
                If reader.HasRows Then
                    While reader.Read
                        ldr = ldt.NewRow()
                        ldr(0) = FieldToString(reader("receipt_no"))
                        ldr(1) = FieldToString(reader("receipt_ref_no"))
                        ' Only the receipt date is formatted through FieldToDate. The other four
                        ' columns are copied as text.
                        ldr(2) = FieldToDate(reader("receipt_date"))
                        ldr(3) = FieldToString(reader("supplier"))
                        ldr(4) = FieldToString(reader("client_po_no"))
                        ldt.Rows.Add(ldr)
                    End While
                End If
                reader.Close()
            End If
        Catch ex As Exception
        Finally
            If Not Connection Is Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try
        ghelpTable = ldt
        grd.DataSource = ldt
        grd.CurrentPageIndex = iPage
        grd.DataBind()
        grd.Visible = True
        Return (ldt.Rows.Count > 0)
    End Function

    ''' <summary>
    ''' Fills a list box with receipt numbers and returns True when any were added. It calls a
    ''' different procedure from the grid overload and passes a non-"D" status through unchanged
    ''' rather than blanking it.
    ''' </summary>
    Function Help_Receipts(ByVal lstBox As ListBox, ByVal Client As String, ByVal Order As String, ByVal Status As String, ByVal Connect As String) As Boolean
        Dim Connection As Odbc.OdbcConnection = OpenConnection(Connect)
        Dim reader As Odbc.OdbcDataReader
        Dim lstatus As String = IIf(Status = "D", "DATA ENTRY", Status)
        Dim ArrParam(2) As sp_Parms
        ArrParam(0) = New sp_Parms(Client, 50)
        ArrParam(1) = New sp_Parms(Order, 50)
        ArrParam(2) = New sp_Parms(lstatus, 50)
        lstBox.Items.Clear()
        Try
            reader = DBQuery(Connection, "get_receipt_master", ArrParam, CommandType.StoredProcedure)
            If Not reader Is Nothing Then
                If reader.HasRows Then
                    While reader.Read
                        lstBox.Items.Add(FieldToString(reader("receipt_no")))
                    End While
                End If
                reader.Close()
            End If
        Catch ex As Exception
        Finally
            If Not Connection Is Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try
        Return (lstBox.Items.Count > 0)
    End Function

    ''' <summary>
    ''' Fills a drop-down with customer codes matching SearchFor under the SearchBy mode, starting
    ''' with a blank entry. It returns nothing, so callers cannot tell an empty result from a
    ''' failure.
    ''' </summary>
    Sub Help_Customer(ByVal lstBox As DropDownList, ByVal Client As String, ByVal SearchBy As String, ByVal SearchFor As String, ByVal Connect As String)
        Dim Connection As Odbc.OdbcConnection = OpenConnection(Connect)
        Dim reader As Odbc.OdbcDataReader
        Dim ArrParam(2) As sp_Parms
        ArrParam(0) = New sp_Parms(Client, 50)
        ' The search text goes before the search mode in the array, which is the reverse of the
        ' argument order. The grid overload below uses the same order.
        ArrParam(1) = New sp_Parms(SearchFor, 50)
        ArrParam(2) = New sp_Parms(SearchBy, 50)
        lstBox.Items.Clear()
        lstBox.Items.Add("")
        Try
            reader = DBQuery(Connection, "get_customer_info2 ", ArrParam, CommandType.StoredProcedure)
            If Not reader Is Nothing Then
                ' There is no HasRows check here, but the outcome is the same: Read returns False
                ' at once on an empty result and the loop adds nothing.
                While reader.Read
                    lstBox.Items.Add(FieldToString(reader("customer")))
                End While
                reader.Close()
            End If
        Catch ex As Exception
        Finally
            If Not Connection Is Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Lists customer codes and names matching SearchFor under the SearchBy mode in the grid.
    ''' Returns True when any customer row came back.
    ''' </summary>
    Function Help_Customer(ByVal grd As DataGrid, ByVal Client As String, ByVal SearchBy As String, ByVal SearchFor As String, ByVal iPage As Integer, ByVal Connect As String) As Boolean
        Dim Connection As Odbc.OdbcConnection = OpenConnection(Connect)
        Dim reader As Odbc.OdbcDataReader
        Dim ldt As DataTable
        Dim ldr As DataRow
        Dim arrHeading() As String = {"Customer", "Customer Name"}
        ldt = Create_HelpTable(arrHeading)
        Dim ArrParam(2) As sp_Parms
        ArrParam(0) = New sp_Parms(Client, 50)
        ArrParam(1) = New sp_Parms(SearchFor, 50)
        ArrParam(2) = New sp_Parms(SearchBy, 50)
        grd.DataSource = Nothing
        grd.SelectedIndex = -1
        grd.DataBind()
        Try
            reader = DBQuery(Connection, "get_customer_info2 ", ArrParam, CommandType.StoredProcedure)
            If Not reader Is Nothing Then
                If reader.HasRows Then
                    While reader.Read
                        ldr = ldt.NewRow()
                        ldr(0) = FieldToString(reader("customer"))
                        ldr(1) = FieldToString(reader("customer_name"))
                        ldt.Rows.Add(ldr)
                    End While
                End If
                reader.Close()
            End If
        Catch ex As Exception
        Finally
            If Not Connection Is Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try
        ' Like every grid lookup here, this overwrites ghelpTable with the customer rows,
        ' replacing whatever an earlier lookup had left there.
        ghelpTable = ldt
        grd.DataSource = ldt
        grd.CurrentPageIndex = iPage
        grd.DataBind()
        grd.Visible = True
        Return (ldt.Rows.Count > 0)
    End Function

#End Region

End Module
