' Fills web list controls and answers single lookups for sales orders, deliveries, routes,
' shipments, suppliers, purchase orders, units of measure and parameter codes by running stored
' procedures over ODBC. Each routine opens a connection with OpenConnection and builds an sp_Parms
' array in the order the procedure expects. It runs the procedure through DBQuery, reads one or
' more named columns per row, then closes the reader and disposes the connection in Finally. Every
' Catch is empty, so a failed query leaves the control with whatever rows were added before the
' failure and the caller sees no error. Most same-named overloads differ mainly in the target
' control type, and the DropDownList versions add a leading blank item.
Imports System.Web.UI.WebControls

Partial Module modPublic
    Public Sub Load_Sales(ByVal ctlBox As ListBox, _
        ByVal Client As String, ByVal Customer As String, _
        ByVal Status As String, ByVal Connect As String)
        ' OpenConnection runs before the Try, so an exception it raises goes straight to the
        ' caller before the list is cleared; every routine here opens its connection outside the
        ' Try in the same way.
        Dim cn As Odbc.OdbcConnection = OpenConnection(Connect)
        Dim dr As Odbc.OdbcDataReader

        ' Clearing first means the box shows only this query's orders; if the query fails, the box
        ' stays empty or partly filled but is still made visible in Finally.
        ctlBox.Items.Clear()
        Try
            ' The three parameters are positional: client, customer, then status.
            Dim oParam(2) As sp_Parms

            oParam(0) = New sp_Parms(Client, 50)
            oParam(1) = New sp_Parms(Customer, 50)
            oParam(2) = New sp_Parms(Status, 50)

            dr = DBQuery(cn, "get_sales_order ", oParam, CommandType.StoredProcedure)
            ' When DBQuery returns Nothing the loop is skipped and the box simply stays empty.
            If dr IsNot Nothing Then
                Do While dr.Read
                    ctlBox.Items.Add(FieldToString(dr.Item("order_no")))
                Loop
                dr.Close()
            End If

        Catch ex As Exception
        Finally
            ' Finally runs after a caught exception too, so the list is shown even when it holds
            ' nothing.
            ctlBox.Visible = True
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
    End Sub  '/* Call By ASPX */
    ''' <summary>
    ''' Same flow as Load_Sales, but only client and customer are passed, and the procedure called
    ''' is get_pending_so.
    ''' </summary>
    Public Sub Load_Pending_SalesOrder(ByVal ctlBox As ListBox, _
        ByVal Client As String, ByVal Customer As String, _
        ByVal Connect As String)
        Dim cn As Odbc.OdbcConnection = OpenConnection(Connect)
        Dim dr As Odbc.OdbcDataReader

        ctlBox.Items.Clear()
        Try
            Dim oParam(1) As sp_Parms

            oParam(0) = New sp_Parms(Client, 50)
            oParam(1) = New sp_Parms(Customer, 50)

            dr = DBQuery(cn, "get_pending_so ", oParam, CommandType.StoredProcedure)
            If dr IsNot Nothing Then
                Do While dr.Read
                    ctlBox.Items.Add(FieldToString(dr.Item("order_no")))
                Loop
                dr.Close()
            End If

        Catch ex As Exception
        Finally
            ctlBox.Visible = True
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
    End Sub  '/* Call By ASPX */

    ''' <summary>
    ''' DropDownList version of the delivery lookup; the blank entry goes in before the query, so it
    ''' stays at index 0 even when the query fails or returns no rows.
    ''' </summary>
    Public Sub Load_Delivery(ByVal ctlBox As DropDownList, ByVal sClient As String, _
        ByVal sCustomer As String, ByVal Connect As String)
        Dim cn As Odbc.OdbcConnection = OpenConnection(Connect)
        Dim dr As Odbc.OdbcDataReader

        ctlBox.Items.Clear()
        ctlBox.Items.Add("")
        Try
            Dim oParam(1) As sp_Parms

            oParam(0) = New sp_Parms(sClient, 50)
            oParam(1) = New sp_Parms(sCustomer, 50)
            dr = DBQuery(cn, "get_customer_delivery ", oParam, CommandType.StoredProcedure)
            If dr IsNot Nothing Then
                Do While dr.Read
                    ctlBox.Items.Add(FieldToString(dr.Item("delivery")))
                Loop
                dr.Close()
            End If

        Catch ex As Exception
        Finally
            ctlBox.Visible = True
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
    End Sub '/* Call By ASPX */
    ''' <summary>
    ''' ListBox version of the same get_customer_delivery lookup, with no leading blank entry.
    ''' </summary>
    Public Sub Load_Delivery(ByVal ctlBox As ListBox, ByVal sClient As String, _
    ByVal sCustomer As String, ByVal Connect As String)
        Dim cn As Odbc.OdbcConnection = OpenConnection(Connect)
        Dim dr As Odbc.OdbcDataReader

        ctlBox.Items.Clear()
        Try
            Dim oParam(1) As sp_Parms

            oParam(0) = New sp_Parms(sClient, 50)
            oParam(1) = New sp_Parms(sCustomer, 50)
            dr = DBQuery(cn, "get_customer_delivery ", oParam, CommandType.StoredProcedure)
            If dr IsNot Nothing Then
                Do While dr.Read
                    ctlBox.Items.Add(FieldToString(dr.Item("delivery")))
                Loop
                dr.Close()
            End If

        Catch ex As Exception
        Finally
            ctlBox.Visible = True
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
    End Sub '/* Call By ASPX */

    Public Sub Load_Route(ByRef ctlBox As ListBox, ByVal connect As String)
        Dim cn As Odbc.OdbcConnection = OpenConnection(connect)
        Dim dr As Odbc.OdbcDataReader

        ctlBox.Items.Clear()
        Try
            ' Dim oParam(-1) creates a zero-length array, so get_routes runs with no parameters
            ' while DBQuery still receives an array rather than Nothing.
            Dim oParam(-1) As sp_Parms

            dr = DBQuery(cn, "get_routes ", oParam, CommandType.StoredProcedure)
            If dr IsNot Nothing Then
                Do While dr.Read
                    ctlBox.Items.Add(FieldToString(dr.Item("route")))
                Loop

                dr.Close()
            End If

        Catch ex As Exception
        Finally
            ctlBox.Visible = True
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
    End Sub '/* Call By ASPX */

    Public Sub Load_Shipment_No(ByRef ctlBox As ListBox, ByVal sType As String, ByVal sStatus As String, _
        ByVal sClient As String, ByVal connect As String)
        Dim cn As Odbc.OdbcConnection = OpenConnection(connect)
        Dim dr As Odbc.OdbcDataReader

        ctlBox.Items.Clear()
        Try
            Dim oParam(2) As sp_Parms

            ' The parameter order here differs from the other loaders: type and status come before
            ' client.
            oParam(0) = New sp_Parms(sType, 50)
            oParam(1) = New sp_Parms(sStatus, 50)
            oParam(2) = New sp_Parms(sClient, 50)
            dr = DBQuery(cn, "get_shipment_no ", oParam, CommandType.StoredProcedure)
            If dr IsNot Nothing Then
                Do While dr.Read
                    ctlBox.Items.Add(FieldToString(dr.Item("shipment_no")))
                Loop

                dr.Close()
            End If

        Catch ex As Exception
        Finally
            ctlBox.Visible = True
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
    End Sub '/* Call By ASPX */

    '13/08/2010 - TMS
#Region " Transmission "

    Public Sub Load_Shipment_Container(ByVal ctlBox As ListBox, ByVal Client As String, _
         ByVal ShipType As String, ByVal ShipmentNo As String, ByVal Connect As String)
        Dim cn As Odbc.OdbcConnection = OpenConnection(Connect)
        Dim dr As Odbc.OdbcDataReader

        ctlBox.Items.Clear()
        Try
            ' Order is client, shipment type, shipment number; only the container_no column is
            ' read back.
            Dim oParam(2) As sp_Parms
            oParam(0) = New sp_Parms(Client, 50)
            oParam(1) = New sp_Parms(ShipType, 50)
            oParam(2) = New sp_Parms(ShipmentNo, 50)

            dr = DBQuery(cn, "tms_shipment_container_get ", oParam, CommandType.StoredProcedure)
            If dr IsNot Nothing Then
                Do While dr.Read
                    ctlBox.Items.Add(FieldToString(dr.Item("container_no")))
                Loop
                dr.Close()
            End If

        Catch ex As Exception
        Finally
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
        ' Visible is set after the Try rather than in Finally; because the empty Catch absorbs
        ' query errors, this line still runs after a failed query.
        ctlBox.Visible = True

    End Sub '/* Call By ASPX */
#End Region

    Public Sub Load_Supplier(ByRef ctlBox As DropDownList, ByVal sClient As String, _
        ByVal ApprovedOnly As Boolean, ByVal connect As String)
        Dim cn As Odbc.OdbcConnection = OpenConnection(connect)
        Dim dr As Odbc.OdbcDataReader
        ' IIf returns Object, which is converted back to String here; True sends "Y" and False
        ' sends "N" as the third parameter.
        Dim sApproved As String = IIf(ApprovedOnly = True, "Y", "N")

        ctlBox.Items.Clear()
        ctlBox.Items.Add("")
        Try
            Dim oParam(2) As sp_Parms

            oParam(0) = New sp_Parms(sClient, 50)
            ' An empty value fills the second slot, which Valid_Supplier and
            ' Read_Supplier_Attribute fill with a specific supplier.
            oParam(1) = New sp_Parms("", 50)
            oParam(2) = New sp_Parms(sApproved, 50)
            dr = DBQuery(cn, "get_supplier ", oParam, CommandType.StoredProcedure)
            If dr IsNot Nothing Then
                Do While dr.Read
                    ctlBox.Items.Add(FieldToString(dr.Item("supplier")))
                Loop
                dr.Close()
            End If
        Catch ex As Exception

        Finally
            ' Unlike most ListBox loaders, this routine never sets Visible, so the control keeps
            ' whatever visibility it already had.
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
    End Sub '/* Call By ASPX */
    ''' <summary>
    ''' ListBox copy of the DropDownList overload above, without the blank entry; it also leaves
    ''' Visible unchanged.
    ''' </summary>
    Public Sub Load_Supplier(ByRef ctlBox As ListBox, ByVal sClient As String, _
        ByVal ApprovedOnly As Boolean, ByVal connect As String)
        Dim cn As Odbc.OdbcConnection = OpenConnection(connect)
        Dim dr As Odbc.OdbcDataReader
        Dim sApproved As String = IIf(ApprovedOnly = True, "Y", "N")

        ctlBox.Items.Clear()
        Try
            Dim oParam(2) As sp_Parms

            oParam(0) = New sp_Parms(sClient, 50)
            oParam(1) = New sp_Parms("", 50)
            oParam(2) = New sp_Parms(sApproved, 50)
            dr = DBQuery(cn, "get_supplier ", oParam, CommandType.StoredProcedure)
            If dr IsNot Nothing Then
                Do While dr.Read
                    ctlBox.Items.Add(FieldToString(dr.Item("supplier")))
                Loop
                dr.Close()
            End If
        Catch ex As Exception

        Finally
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
    End Sub '/* Call By ASPX */

    Public Function Read_Supplier_Attribute(ByVal sAttribute As String, ByVal sClient As String, _
        ByVal sSupplier As String, ByVal connect As String) As Object
        Dim cn As Odbc.OdbcConnection = OpenConnection(connect)
        Dim dr As Odbc.OdbcDataReader
        Dim oValue As String

        Try
            Dim oParam(1) As sp_Parms
            ' Only client and supplier are sent here, two parameters where the other get_supplier
            ' calls send three.
            oParam(0) = New sp_Parms(sClient, 50)
            oParam(1) = New sp_Parms(sSupplier, 50)

            dr = DBQuery(cn, "get_supplier ", oParam, CommandType.StoredProcedure)
            If dr IsNot Nothing Then
                ' Only the first row is read; a lookup that returns several rows for the same
                ' supplier yields the value from whichever comes first.
                dr.Read()
                ' The column is chosen by name at run time. If no row came back or the name is not
                ' in the result set, this line throws, the empty Catch absorbs it, and the
                ' function returns Nothing because oValue was never assigned.
                oValue = dr.Item(sAttribute)
                dr.Close()
            End If
        Catch ex As Exception
        Finally
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
        Return oValue
    End Function '/* Call By ASPX */

    Public Function Valid_Supplier(ByVal sClient As String, ByVal Supplier As String, _
        ByVal ApprovedOnly As Boolean, ByVal Connect As String) As Boolean
        Dim cn As Odbc.OdbcConnection
        Dim dr As Odbc.OdbcDataReader
        Dim Valid As Boolean = False

        ' Both sClient and Supplier must not be Nothing, because .Length on Nothing throws. An
        ' empty value returns False without running the query or opening a connection.
        If sClient.Length = 0 OrElse Supplier.Length = 0 Then Return False
        cn = OpenConnection(Connect)
        Try
            Dim oParam(2) As sp_Parms
            oParam(0) = New sp_Parms(sClient, 50)
            oParam(1) = New sp_Parms(Supplier, 50)
            ' ApprovedOnly is passed as a Boolean through a different sp_Parms constructor,
            ' whereas Load_Supplier sends the flag as "Y" or "N".
            oParam(2) = New sp_Parms(ApprovedOnly)

            dr = DBQuery(cn, "get_supplier ", oParam, CommandType.StoredProcedure)
            If dr IsNot Nothing Then
                ' A supplier counts as valid when the procedure returns at least one row; a failed
                ' query leaves Valid at False.
                If dr.HasRows Then Valid = True
                dr.Close()
            End If
        Catch ex As Exception
        Finally
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
        Return Valid
    End Function '/* Call By ASPX */

    Public Sub Load_Purchases(ByVal ctlBox As ListBox, ByVal Client As String, _
        ByVal Status As String, ByVal Attribute As String, ByVal Connect As String)
        Dim cn As Odbc.OdbcConnection = OpenConnection(Connect)
        Dim dr As Odbc.OdbcDataReader

        ctlBox.Items.Clear()
        Try
            Dim oParam(2) As sp_Parms

            oParam(0) = New sp_Parms(Client, 50)
            oParam(1) = New sp_Parms(Status, 50)
            ' Attribute is sent to the procedure as its third parameter and is also the column
            ' name read back below.
            oParam(2) = New sp_Parms(Attribute, 50)

            dr = DBQuery(cn, "extract_purchase_order ", oParam, CommandType.StoredProcedure)
            If dr IsNot Nothing Then
                Do While dr.Read
                    ' If Attribute names no column in the result set, the first Item call throws
                    ' and the list stays empty.
                    ctlBox.Items.Add(FieldToString(dr.Item(Attribute)))
                Loop
                dr.Close()
            End If

        Catch ex As Exception
        Finally
            ctlBox.Visible = True
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
    End Sub '/* Call By ASPX */

    ''' <summary>
    ''' Fills the ListBox with the item numbers of one purchase order's lines and reports whether
    ''' any were found.
    ''' </summary>
    Public Function Load_Purchased_Items(ByVal lstCtrl As ListBox, ByVal Client As String, _
 ByVal PO As String, ByVal connect As String) As Boolean
        Dim cn As Odbc.OdbcConnection = OpenConnection(connect)
        Dim dr As Odbc.OdbcDataReader

        lstCtrl.Items.Clear()
        Try
            Dim oParam(1) As sp_Parms

            oParam(0) = New sp_Parms(Client, 50)
            oParam(1) = New sp_Parms(PO, 50)

            dr = DBQuery(cn, "get_order_lines ", oParam, CommandType.StoredProcedure)
            If dr IsNot Nothing Then
                Do While dr.Read
                    lstCtrl.Items.Add(FieldToString(dr.Item("item_no")))
                Loop
                dr.Close()
            End If
        Catch ex As Exception
        Finally
            lstCtrl.Visible = True
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
        ' The return value is based on the list's final count, so it is True even if the query
        ' failed after adding some rows, and False when it failed before the first.
        Return lstCtrl.Items.Count > 0
    End Function '/* Call By ASPX */

    Public Function Load_Purchased_Items(ByVal grdCtrl As DataGrid, ByVal Client As String, _
        ByVal PO As String, ByVal Connect As String) As Boolean
        Dim cn As Odbc.OdbcConnection = OpenConnection(Connect)
        Dim dr As Odbc.OdbcDataReader
        ' These three headings define the help table; the row values below are written to columns
        ' 0, 1 and 2 in the same order as these headings.
        Dim sHead() As String = {"Item/Product", "UOM", "Qty Ordered"}
        Dim oTable As DataTable = Create_HelpTable(sHead)
        Dim row As DataRow

        ' The grid is unbound and its selection reset to -1 before the query, so lines from a
        ' previous order cannot stay on screen if this lookup fails.
        grdCtrl.DataSource = Nothing
        grdCtrl.SelectedIndex = -1
        grdCtrl.DataBind()
        Try
            Dim oParam(1) As sp_Parms

            oParam(0) = New sp_Parms(Client, 50)
            oParam(1) = New sp_Parms(PO, 50)

            dr = DBQuery(cn, "get_order_lines ", oParam, CommandType.StoredProcedure)
            If dr IsNot Nothing Then
                Do While dr.Read
                    ' Columns are addressed by index, so adding or reordering headings in sHead
                    ' needs matching changes to these assignments.
                    row = oTable.NewRow
                    row(0) = FieldToString(dr.Item("item_no"))
                    row(1) = FieldToString(dr.Item("item_uom"))
                    row(2) = FieldToString(dr.Item("qty_ordered"))
                    oTable.Rows.Add(row)
                Loop
                dr.Close()
            End If
        Catch ex As Exception
        Finally
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try

        ' Binding happens after Finally, so the grid shows every row read before any failure, and
        ' an empty table when none were read.
        grdCtrl.DataSource = oTable
        grdCtrl.DataBind()
        Return oTable.Rows.Count > 0
    End Function '/* Call By ASPX */

    Public Function Load_Returns_DocRef(ByVal ctlBox As ListBox, ByVal Client As String, _
        ByVal Customer As String, ByVal Collect As String, ByVal Status As String, _
        ByVal Connect As String) As Boolean
        Dim cn As Odbc.OdbcConnection = OpenConnection(Connect)
        Dim dr As Odbc.OdbcDataReader

        ctlBox.Items.Clear()
        Try
            ' Four positional parameters: client, customer, collect, status.
            Dim oParam(3) As sp_Parms

            oParam(0) = New sp_Parms(Client, 50)
            oParam(1) = New sp_Parms(Customer, 50)
            oParam(2) = New sp_Parms(Collect, 50)
            oParam(3) = New sp_Parms(Status, 50)

            dr = DBQuery(cn, "get_collection_memo ", oParam, CommandType.StoredProcedure)
            If dr IsNot Nothing Then
                Do While dr.Read
                    ctlBox.Items.Add(FieldToString(dr.Item("collection")))
                Loop
                dr.Close()
            End If
        Catch ex As Exception
        Finally
            ctlBox.Visible = True
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
        ' True when at least one collection reference was loaded into the box.
        Return ctlBox.Items.Count > 0
    End Function '/* Call By ASPX */

    Public Function PO_ItemQty(ByVal Client As String, ByVal Item As String, _
       ByVal PO As String, ByVal Connect As String) As Long
        Dim cn As Odbc.OdbcConnection = OpenConnection(Connect)
        Dim dr As Odbc.OdbcDataReader

        ' qty stays 0 when the procedure returns no row or the query fails, so callers get 0 in
        ' both cases.
        Dim qty As Double
        Try
            Dim oParam(2) As sp_Parms
            oParam(0) = New sp_Parms(Client, 50)
            oParam(1) = New sp_Parms(Item, 50)
            oParam(2) = New sp_Parms(PO, 50)

            dr = DBQuery(cn, "check_os_po_qty ", oParam, CommandType.StoredProcedure)
            If dr IsNot Nothing Then
                ' HasRows is checked before Read, so an empty result skips the field read rather
                ' than reading past the end.
                If dr.HasRows Then
                    dr.Read()
                    qty = FieldToNumber(dr.Item("os_qty"))
                End If
                dr.Close()
            End If

        Catch ex As Exception
        Finally
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
        ' CLng rounds to the nearest whole number and sends halves to the even neighbour: an
        ' outstanding quantity of 2.5 returns 2 and 3.5 returns 4.
        Return CLng(qty)
    End Function '/* Call By ASPX */

    Public Sub Load_UOM(ByRef ctlBox As DropDownList, ByVal sClient As String, _
       ByVal sItem As String, ByVal connect As String)

        Dim cn As Odbc.OdbcConnection = OpenConnection(connect)
        Dim dr As Odbc.OdbcDataReader
        ctlBox.Items.Clear()
        ' Blank entry at index 0, added before the query so it survives a failed lookup.
        ctlBox.Items.Add("")
        Try
            Dim oParam(1) As sp_Parms
            oParam(0) = New sp_Parms(sClient, 50)
            ' ToString on a String gives back the same value; a Nothing sItem throws here, inside
            ' the Try, so the list keeps only its blank entry.
            oParam(1) = New sp_Parms(sItem.ToString, 50)
            dr = DBQuery(cn, "get_product_uom ", oParam, CommandType.StoredProcedure)

            If dr IsNot Nothing Then
                Do While dr.Read
                    ctlBox.Items.Add(FieldToString(dr.Item("uom")))
                Loop
                dr.Close()
            End If

        Catch ex As Exception
        Finally
            ' This DropDownList overload does not touch Visible, unlike the ListBox overload that
            ' follows.
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try

    End Sub '/* Call By ASPX */
    Public Sub Load_UOM(ByRef ctlBox As ListBox, ByVal sClient As String, _
          ByVal sItem As String, ByVal connect As String)

        Dim cn As Odbc.OdbcConnection = OpenConnection(connect)
        Dim dr As Odbc.OdbcDataReader

        ctlBox.Items.Clear()
        Try
            Dim oParam(1) As sp_Parms
            oParam(0) = New sp_Parms(sClient, 50)
            oParam(1) = New sp_Parms(sItem.ToString, 50)

            dr = DBQuery(cn, "get_product_uom ", oParam, CommandType.StoredProcedure)
            If dr IsNot Nothing Then
                Do While dr.Read
                    ctlBox.Items.Add(FieldToString(dr.Item("uom")))
                Loop

                dr.Close()
            End If

        Catch ex As Exception
        Finally
            ctlBox.Visible = True
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try

    End Sub '/* Call By ASPX */

    '9/7/2010
    Public Sub Load_UOM(ByRef ctlBox As ListBox, ByVal connect As String, _
      Optional ByVal sUnit As String = "")

        ' Loads every unit from get_uom, or only the units that begin with sUnit when a filter is
        ' given; the filtering is done here rather than by the procedure.
        Dim cn As Odbc.OdbcConnection = OpenConnection(connect)
        Dim dr As Odbc.OdbcDataReader
        ctlBox.Items.Clear()
        Try
            Dim oParam(0) As sp_Parms
            ' A single empty parameter is sent, so the procedure does not receive the sUnit
            ' filter.
            oParam(0) = New sp_Parms("", 50)
            dr = DBQuery(cn, "get_uom", oParam, CommandType.StoredProcedure)
            If dr IsNot Nothing Then
                Do While dr.Read
                    ' An empty sUnit adds every unit the procedure returns.
                    If sUnit = "" Then
                        ctlBox.Items.Add(FieldToString(dr.Item("uom")))
                    Else
                        ' Prefix match: sUnit "ct" becomes "CT" and is compared with the first two
                        ' characters of each unit, so "CTN" matches while "CS" does not. Only
                        ' sUnit is uppercased, so a stored "ctn" would not match, and a sUnit
                        ' longer than the unit never matches.
                        If sUnit.ToString.ToUpper = Left(FieldToString(dr.Item("uom")), Len(sUnit.ToString)) Then
                            ctlBox.Items.Add(FieldToString(dr.Item("uom")))
                        End If
                    End If
                Loop
                dr.Close()
            End If

        Catch ex As Exception
        Finally
            ctlBox.Visible = True
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try

    End Sub
    Public Sub Load_Brand(ByRef ctlBox As ListBox, ByVal Ref_Code As String, _
   ByVal connect As String, ByVal user_grp As String, Optional ByVal Sorted As Boolean = True)

        Dim cn As Odbc.OdbcConnection = OpenConnection(connect)
        Dim dr As Odbc.OdbcDataReader
        Dim mSorted As String
        ' Sorted False leaves "DS" as the third parameter and True replaces it with "Y"; what each
        ' value selects is decided inside parameter_get.
        mSorted = "DS"

        If Sorted = True Then mSorted = "Y"

        ctlBox.Items.Clear()
        Try
            Dim oParam(3) As sp_Parms
            ' Order: Ref_Code, an empty value, the sort flag, then user_grp.
            oParam(0) = New sp_Parms(Ref_Code, 50)
            oParam(1) = New sp_Parms("", 50)
            oParam(2) = New sp_Parms(mSorted, 50)
            oParam(3) = New sp_Parms(user_grp, 50)
            dr = DBQuery(cn, "parameter_get ", oParam, CommandType.StoredProcedure)

            If dr IsNot Nothing Then
                Do While dr.Read
                    ' Only the Param_Code column is read from each row.
                    ctlBox.Items.Add(FieldToString(dr.Item("Param_Code")))
                Loop
                dr.Close()
            End If

        Catch ex As Exception
        Finally
            ctlBox.Visible = True
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try

    End Sub

End Module
