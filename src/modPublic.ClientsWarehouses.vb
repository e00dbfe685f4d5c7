' Looks up clients, customers, PO owners, stock figures, warehouses and stations for the web
' pages. Most routines call a stored procedure, while one uses inline SQL. Each routine opens its
' own connection with OpenConnection, wraps its arguments in an sp_Parms array for DBQuery, reads
' the returned OdbcDataReader, and closes and disposes the connection in its Finally block, so no
' state is shared between calls. Exceptions raised inside the Try blocks are swallowed; only
' GetStockStatus reports them, through Msgbox. A failed query therefore looks the same as an empty
' result: "", False or an empty list. The Load_ routines fill controls, the PDA_ routines return
' only the first row, and the Check_ routines return True when any row comes back.
Imports System
Imports System.Web
Imports Microsoft.VisualBasic
Imports System.Web.Configuration
Imports System.Web.HttpServerUtility
Imports System.Data
Imports System.Data.Odbc
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Math

Partial Module modPublic

    'PO's
    Public Function Load_PO_Owner(ByVal lstCtrl As ListBox, ByVal Client As String, ByVal PO As String, ByVal Item As String, ByVal Connect As String) As Boolean
        ' OpenConnection is called before the Try, so a failure to open the connection reaches the
        ' caller instead of being swallowed like query errors.
        Dim cnn As OdbcConnection = OpenConnection(Connect)
        Dim dtrData As OdbcDataReader
        Dim param(2) As sp_Parms
        ' Clearing the list first means a failed query leaves it empty rather than showing owners
        ' from an earlier item.
        lstCtrl.Items.Clear()
        Try
            param(0) = New sp_Parms(Client, 50)
            param(1) = New sp_Parms(PO, 50)
            param(2) = New sp_Parms(Item, 50)
            ' The three values go to the procedure in the order client, PO, item.
            dtrData = DBQuery(cnn, "get_po_owner ", param, CommandType.StoredProcedure)
            If Not (dtrData Is Nothing) Then
                While dtrData.Read
                    lstCtrl.Items.Add(FieldToString(dtrData("owner")))
                End While
                dtrData.Close()
            End If
        Catch ex As Exception
        Finally
            ' The list is made visible in Finally, so it shows even when the query failed and the
            ' list stayed empty.
            lstCtrl.Visible = True

            If Not (cnn Is Nothing) Then
                cnn.Close()
                cnn.Dispose()
            End If
        End Try

        ' True only when at least one owner was added, so False covers both "no owners" and a
        ' swallowed query error.
        Return (lstCtrl.Items.Count > 0)
    End Function

    Public Function GetStockStatus(ByVal Client As String, ByVal Item As String, ByVal Connect As String, ByVal Grade As String, ByVal Lot As String, ByVal Batch As String, ByVal Size As String, ByVal ItemColor As String, ByVal ItemClass As String, ByVal Owner As String, ByVal Supplier As String) As Item_Status
        Dim cnn As OdbcConnection = OpenConnection(Connect)
        Dim dtrData As OdbcDataReader
        ' Item_Status starts with its default values and is returned unchanged when no row comes
        ' back or the query fails.
        Dim StockStatus As New Item_Status()
        ' The array holds ten parameters, because VB bounds run from 0 to 9. They are passed to
        ' the procedure in this order: client, item, grade, lot, batch, size, color, class, owner,
        ' supplier.
        Dim param(9) As sp_Parms
        Try
            param(0) = New sp_Parms(Client, 50)
            param(1) = New sp_Parms(Item, 50)
            param(2) = New sp_Parms(Grade, 50)
            param(3) = New sp_Parms(Lot, 50)
            param(4) = New sp_Parms(Batch, 50)
            param(5) = New sp_Parms(Size, 50)
            param(6) = New sp_Parms(ItemColor, 50)
            param(7) = New sp_Parms(ItemClass, 50)
            param(8) = New sp_Parms(Owner, 50)
            param(9) = New sp_Parms(Supplier, 50)
            dtrData = DBQuery(cnn, "compute_item_stock2 ", param, CommandType.StoredProcedure)
            If Not (dtrData Is Nothing) Then
                If dtrData.HasRows Then
                    ' Only the first row is read; any further rows from the procedure are ignored.
                    dtrData.Read()
                    StockStatus.Qty_OnHand = FieldToNumber(dtrData.Item("qoh"))
                    StockStatus.Qty_Available = FieldToNumber(dtrData.Item("qty_avail"))
                    StockStatus.Qty_Sales = FieldToNumber(dtrData.Item("qty_sales"))
                    StockStatus.Qty_OnOrder = FieldToNumber(dtrData.Item("qoo"))
                    ' The column names differ from the field names: qty_picking feeds
                    ' Qty_Allocated and qty_rcvg feeds Qty_Receipt, so keep this mapping in step
                    ' with the procedure's columns.
                    StockStatus.Qty_Allocated = FieldToNumber(dtrData.Item("qty_picking"))
                    StockStatus.Qty_Picked = FieldToNumber(dtrData.Item("qty_picked"))
                    StockStatus.Qty_Receipt = FieldToNumber(dtrData.Item("qty_rcvg"))
                    StockStatus.Qty_Reserved = FieldToNumber(dtrData.Item("qty_reserved"))
                End If
                dtrData.Close()
            End If
        Catch ex As Exception
            ' This is the only routine in the module that reports an error instead of silently
            ' returning defaults.
            Msgbox(Nothing, Nothing, ex.Message)
        Finally
            If Not (cnn Is Nothing) Then
                cnn.Close()
                cnn.Dispose()
            End If
        End Try
        Return StockStatus
    End Function


#Region "GLOBAL"

    ''' <summary>
    ''' sAttribute is used as a column name in the get_client result. If it names a column the row
    ''' lacks, the reader throws, the catch swallows it, and the result is "".
    ''' </summary>
    Public Function Read_Client_Attribute(ByVal sAttribute As String, ByVal sClient As String, ByVal Connect As String) As String
        Dim cnn As OdbcConnection = OpenConnection(Connect)
        Dim dtrData As OdbcDataReader
        Dim Result As String = ""
        Dim param() As sp_Parms
        Try
            ' The array is sized with an upper bound of 0, which gives exactly one element: the
            ' client code.
            param = New sp_Parms(0) {}
            param(0) = New sp_Parms(sClient, 50)
            ' Retrieve all rows
            dtrData = DBQuery(cnn, "get_client ", param, CommandType.StoredProcedure)
            If Not dtrData Is Nothing Then
                If dtrData.HasRows Then
                    dtrData.Read()
                    Result = FieldToString(dtrData.Item(sAttribute))
                End If
                dtrData.Close()
            End If
        Catch ex As Exception
        Finally
            If Not (cnn Is Nothing) Then
                cnn.Close()
                cnn.Dispose()
            End If
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' An empty client code returns False straight away, without opening a connection.
    ''' </summary>
    Public Function Check_Valid_Client(ByVal Client As String, ByVal Connect As String) As Boolean
        Dim cnn As OdbcConnection
        Dim dtrData As OdbcDataReader
        Dim Result As Boolean = False
        Dim param() As sp_Parms

        If Client.Length > 0 Then
            cnn = OpenConnection(Connect)
            Try
                param = New sp_Parms(0) {}
                param(0) = New sp_Parms(Client, 50)
                dtrData = DBQuery(cnn, "get_client ", param, CommandType.StoredProcedure)
                If Not dtrData Is Nothing Then
                    ' Any row at all counts as a valid client, and no column is inspected.
                    ' Read_Client_Attribute reads the same procedure.
                    If dtrData.HasRows Then Result = True
                    dtrData.Close()
                End If
            Catch ex As Exception
            Finally
                If Not (cnn Is Nothing) Then
                    cnn.Close()
                    cnn.Dispose()
                End If
            End Try
        End If

        Return Result
    End Function

    ''' <summary>
    ''' This overload checks membership through get_group_clients rather than get_client. The group
    ''' goes first and the client second, which is the reverse of the argument order.
    ''' </summary>
    Public Function Check_Valid_Client(ByVal Client As String, ByVal UserGroup As String, ByVal Connect As String) As Boolean
        Dim cnn As OdbcConnection = OpenConnection(Connect)
        Dim dtrData As OdbcDataReader
        Dim Result As Boolean = False
        Dim param(1) As sp_Parms

        Try
            param(0) = New sp_Parms(UserGroup, 50)
            param(1) = New sp_Parms(Client, 50)
            dtrData = DBQuery(cnn, "get_group_clients ", param, CommandType.StoredProcedure)
            If Not dtrData Is Nothing Then
                If dtrData.HasRows Then Result = True
                dtrData.Close()
            End If
        Catch ex As Exception
        Finally
            If Not (cnn Is Nothing) Then
                cnn.Close()
                cnn.Dispose()
            End If
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' This works like Read_Client_Attribute, but reads from get_client_customer keyed by client
    ''' and customer code. sAttribute must be a column that procedure returns.
    ''' </summary>
    Public Function Read_Customer_Attribute(ByVal sAttribute As String, ByVal sClient As String, ByVal sCustomer As String, ByVal Connect As String) As String
        Dim cnn As OdbcConnection = OpenConnection(Connect)
        Dim dtrData As OdbcDataReader
        Dim Result As String = ""
        Dim param(1) As sp_Parms

        Try
            param(0) = New sp_Parms(sClient, 50)
            param(1) = New sp_Parms(sCustomer, 50)
            dtrData = DBQuery(cnn, "get_client_customer ", param, CommandType.StoredProcedure)
            If Not dtrData Is Nothing Then
                If dtrData.HasRows Then
                    dtrData.Read()
                    Result = FieldToString(dtrData.Item(sAttribute))
                End If
                dtrData.Close()
            End If
        Catch ex As Exception
        Finally
            If Not (cnn Is Nothing) Then
                cnn.Close()
                cnn.Dispose()
            End If
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' This looks up a customer by name instead of by code, using an inline parameterized query.
    ''' sAttribute can only be one of the three selected columns: client, customer or customer_name.
    ''' </summary>
    Public Function Read_CustomerName(ByVal sAttribute As String, ByVal sClient As String, ByVal sCustomername As String, ByVal Connect As String) As String
        Dim cnn As OdbcConnection = OpenConnection(Connect)
        Dim dtrData As OdbcDataReader
        Dim Result As String = ""
        Dim sqlstr As String
        Dim Command As OdbcCommand

        Try
            ' ODBC binds "?" placeholders by position, not by the names given below. The
            ' parameters must therefore be added in the same order as they appear in the SQL: name
            ' first, then client.
            sqlstr = "select client, customer, customer_name from customer_master where customer_name = ? and client = ?"
            Command = New OdbcCommand(sqlstr, cnn)
            Command.CommandType = CommandType.Text
            ' If(x, "") turns a Nothing argument into an empty string, so a parameter value is
            ' always supplied.
            Command.Parameters.AddWithValue("customer_name", If(sCustomername, ""))
            Command.Parameters.AddWithValue("client", If(sClient, ""))
            dtrData = Command.ExecuteReader
            ' The result of Read is not checked. When no customer matches, reading Item throws,
            ' the catch swallows it, and the function returns "".
            dtrData.Read()
            Result = FieldToString(dtrData.Item(sAttribute))
            dtrData.Close()
        Catch ex As Exception
        Finally
            If Not (cnn Is Nothing) Then
                cnn.Close()
                cnn.Dispose()
            End If
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' This is the same pattern as Read_Customer_Attribute but uses get_client_customername. The
    ''' second argument is passed through as sCustomer.
    ''' </summary>
    Public Function Read_CustomerName_attribute(ByVal sAttribute As String, ByVal sClient As String, ByVal sCustomer As String, ByVal Connect As String) As String
        Dim cnn As OdbcConnection = OpenConnection(Connect)
        Dim dtrData As OdbcDataReader
        Dim Result As String = ""
        Dim param(1) As sp_Parms

        Try
            param(0) = New sp_Parms(sClient, 50)
            param(1) = New sp_Parms(sCustomer, 50)
            dtrData = DBQuery(cnn, "get_client_customername ", param, CommandType.StoredProcedure)
            If Not dtrData Is Nothing Then
                If dtrData.HasRows Then
                    dtrData.Read()
                    Result = FieldToString(dtrData.Item(sAttribute))
                End If
                dtrData.Close()
            End If
        Catch ex As Exception
        Finally
            If Not (cnn Is Nothing) Then
                cnn.Close()
                cnn.Dispose()
            End If
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' The input box gets the first station returned for the warehouse and station type. If there
    ''' are no rows, or the query fails, the box keeps whatever value it already had.
    ''' </summary>
    Public Sub Load_Warehouse_CheckinStation(ByRef ctlBox As HtmlControls.HtmlInputText, ByVal sWhse As String, ByVal sStationType As String, ByVal connect As String)
        Dim cnn As OdbcConnection = OpenConnection(connect)
        Dim dtrData As OdbcDataReader
        Dim param(1) As sp_Parms
        Dim arrtempList As New ArrayList()

        Try
            param(0) = New sp_Parms(sWhse.ToString, 50)
            param(1) = New sp_Parms(sStationType.ToString, 50)
            dtrData = DBQuery(cnn, "get_whse_station2 ", param, CommandType.StoredProcedure)
            If Not dtrData Is Nothing Then
                If dtrData.HasRows Then
                    Do While dtrData.Read()
                        ' Every station is collected even though only the first is used below. The
                        ' list is gathered first and the control is filled only after the
                        ' connection has closed.
                        arrtempList.Add(FieldToString(dtrData("station")))
                    Loop
                    dtrData.Close()
                End If
            End If
        Catch ex As Exception
        Finally
            If Not (cnn Is Nothing) Then
                cnn.Close()
                cnn.Dispose()
            End If
        End Try

        If (arrtempList.Count() >= 1) Then
            ctlBox.Value = arrtempList(0).ToString
        End If
    End Sub

    ''' <summary>
    ''' This returns True only when the warehouse and station are both non-empty and the station is
    ''' one of the stations that get_whse_station2 lists for the warehouse and type.
    ''' </summary>
    Public Function Check_Warehouse_CheckinStation(ByVal warehouse As String, ByVal station As String, ByVal stationType As String, ByVal Connect As String) As Boolean
        Dim cnn As OdbcConnection
        Dim dtrData As OdbcDataReader
        Dim result As Boolean = False
        Dim param(1) As sp_Parms
        Dim arrtempList As New ArrayList()
        Dim counter As Integer

        ' If either string is empty, no query runs, the list stays empty, and the result falls
        ' through to False.
        If warehouse.Length > 0 And station.Length > 0 Then
            cnn = OpenConnection(Connect)
            Try
                param(0) = New sp_Parms(warehouse.ToString, 50)
                param(1) = New sp_Parms(stationType.ToString, 50)
                dtrData = DBQuery(cnn, "get_whse_station2 ", param, CommandType.StoredProcedure)
                If Not dtrData Is Nothing Then
                    If dtrData.HasRows Then
                        Do While dtrData.Read()
                            arrtempList.Add(FieldToString(dtrData("station")))
                        Loop
                    End If
                    dtrData.Close()
                End If
            Catch ex As Exception
            Finally
                If Not (cnn Is Nothing) Then
                    cnn.Close()
                    cnn.Dispose()
                End If
            End Try
        End If

        ' This is a linear search with VB string equality. For example, with a list of S1, S2 and
        ' station S2, the first pass sets False, the second sets True and exits the loop.
        If (arrtempList.Count() >= 1) Then
            For counter = 0 To arrtempList.Count() - 1
                If station.ToString = arrtempList(counter).ToString Then
                    result = True : Exit For
                Else
                    result = False
                End If
            Next
        Else
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' This overload fills an HTML text input with the client's first warehouse, leaving the input
    ''' unchanged when the client has none.
    ''' </summary>
    Public Sub Load_Client_Warehouse(ByRef ctlBox As HtmlControls.HtmlInputText, ByVal sClient As String, ByVal connect As String)
        Dim cnn As OdbcConnection = OpenConnection(connect)
        Dim dtrData As OdbcDataReader
        Dim param(0) As sp_Parms
        Dim arrtempList As New ArrayList()

        ' The client code is uppercased before it is passed to get_client_warehouse, and the
        ' ListBox overload does the same.
        sClient = sClient.ToUpper

        Try
            param(0) = New sp_Parms(sClient.ToString, 50)
            dtrData = DBQuery(cnn, "get_client_warehouse ", param, CommandType.StoredProcedure)
            If Not dtrData Is Nothing Then
                Do While dtrData.Read()
                    arrtempList.Add(FieldToString(dtrData("warehouse")))
                Loop
                dtrData.Close()
            End If
        Catch ex As Exception
        Finally
            If Not (cnn Is Nothing) Then
                cnn.Close()
                cnn.Dispose()
            End If
        End Try

        If (arrtempList.Count() >= 1) Then
            ctlBox.Value = arrtempList(0).ToString
        End If
    End Sub

    ''' <summary>
    ''' The ListBox overload adds every warehouse for the client. An optional Warehouse prefix
    ''' narrows the list.
    ''' </summary>
    Public Sub Load_Client_Warehouse(ByRef ctlBox As WebControls.ListBox, ByVal sClient As String, ByVal connect As String, Optional ByVal Warehouse As String = "")
        Dim cnn As OdbcConnection = OpenConnection(connect)
        Dim dtrData As OdbcDataReader
        Dim param(0) As sp_Parms

        sClient = sClient.ToUpper

        ctlBox.Items.Clear()
        Try
            param(0) = New sp_Parms(sClient, 50)
            dtrData = DBQuery(cnn, "get_client_warehouse ", param, CommandType.StoredProcedure)
            If Not dtrData Is Nothing Then
                While dtrData.Read
                    If Warehouse = "" Then
                        ctlBox.Items.Add(FieldToString(dtrData.Item("warehouse")))
                    Else
                        ' This is a prefix match. With Warehouse "W1", the row "W10" matches
                        ' because Left("W10", 2) is "W1" and it is added, while "X1" is skipped.
                        If Warehouse.ToString = Left(FieldToString(dtrData.Item("warehouse")), Len(Warehouse.ToString)) Then
                            ctlBox.Items.Add(FieldToString(dtrData.Item("warehouse")))
                        End If
                    End If
                End While
                dtrData.Close()
            End If
        Catch ex As Exception
        Finally
            ' The list box is made visible even after a failed query.
            ctlBox.Visible = True
            If Not (cnn Is Nothing) Then
                cnn.Close()
                cnn.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The list box is only cleared, never filled. The return value is the client's first
    ''' warehouse, or "" if there are no rows or the query fails.
    ''' </summary>
    Public Function PDA_Get_Client_Warehouse(ByRef ctlBox As WebControls.ListBox, ByVal sClient As String, ByVal connect As String, Optional ByVal Warehouse As String = "") As String
        Dim cnn As OdbcConnection = OpenConnection(connect)
        Dim dtrData As OdbcDataReader
        Dim param(0) As sp_Parms
        Dim sResult As String = ""

        sClient = sClient.ToUpper

        ctlBox.Items.Clear()
        Try
            param(0) = New sp_Parms(sClient, 50)
            dtrData = DBQuery(cnn, "get_client_warehouse ", param, CommandType.StoredProcedure)
            If Not dtrData Is Nothing Then
                While dtrData.Read
                    sResult = FieldToString(dtrData.Item("warehouse"))
                    ' Exit While stops after the first row, so the result depends on the row order
                    ' the procedure returns.
                    Exit While
                End While
                dtrData.Close()
            End If
        Catch ex As Exception
        Finally
            If Not (cnn Is Nothing) Then
                cnn.Close()
                cnn.Dispose()
            End If
        End Try

        Return sResult
    End Function

    ''' <summary>
    ''' This is the reverse lookup: it finds the warehouse a station belongs to. The station type
    ''' goes first in the parameters and the station second.
    ''' </summary>
    Public Function Get_Station_Warehouse(ByVal Station As String, ByVal StationType As String, ByVal Connect As String) As String
        Dim cnn As OdbcConnection = OpenConnection(Connect)
        Dim dtrData As OdbcDataReader
        Dim Result As String = ""
        Dim param() As sp_Parms

        Try
            param = New sp_Parms(1) {}
            param(0) = New sp_Parms(StationType, 50)
            param(1) = New sp_Parms(Station, 50)
            ' Retrieve all rows
            dtrData = DBQuery(cnn, "get_station_warehouse ", param, CommandType.StoredProcedure)
            If Not dtrData Is Nothing Then
                If dtrData.HasRows Then
                    dtrData.Read()
                    Result = FieldToString(dtrData.Item("warehouse"))
                End If
                dtrData.Close()
            End If
        Catch ex As Exception
        Finally
            If Not (cnn Is Nothing) Then
                cnn.Close()
                cnn.Dispose()
            End If
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Unlike the loaders, this passes the warehouse as a second parameter to get_client_warehouse.
    ''' The pair counts as valid when any row comes back, and the client is not uppercased here.
    ''' </summary>
    Public Function Check_Valid_Warehouse(ByVal Client As String, ByVal Warehouse As String, ByVal connect As String) As Boolean
        Dim cnn As OdbcConnection = OpenConnection(connect)
        Dim dtrData As OdbcDataReader
        Dim result As Boolean = False

        Dim param(1) As sp_Parms
        Try
            param(0) = New sp_Parms(Client, 50)
            param(1) = New sp_Parms(Warehouse, 50)
            dtrData = DBQuery(cnn, "get_client_warehouse ", param, CommandType.StoredProcedure)
            If Not dtrData Is Nothing Then
                If dtrData.HasRows Then result = True
                dtrData.Close()
            End If
        Catch ex As Exception
        Finally
            If Not (cnn Is Nothing) Then
                cnn.Close()
                cnn.Dispose()
            End If
        End Try

        Return result
    End Function

    ''' <summary>
    ''' This fills the list with the stations returned for an operator, station type and warehouse.
    ''' It returns True only when at least one row came back.
    ''' </summary>
    Public Function Get_User_Warehouse_Station(ByVal lstCtrl As ListBox, ByVal [Operator] As String, ByVal StationType As String, ByVal Warehouse As String, ByVal Connect As String) As Boolean
        Dim cnn As OdbcConnection = OpenConnection(Connect)
        Dim dtrData As OdbcDataReader
        Dim Result As Boolean = False
        Dim param(2) As sp_Parms

        lstCtrl.Items.Clear()
        Try
            param(0) = New sp_Parms([Operator], 50)
            param(1) = New sp_Parms(StationType, 50)
            param(2) = New sp_Parms(Warehouse, 50)
            dtrData = DBQuery(cnn, "get_operator_station ", param, CommandType.StoredProcedure)
            If Not dtrData Is Nothing Then
                If dtrData.HasRows Then
                    While dtrData.Read
                        lstCtrl.Items.Add(FieldToString(dtrData.Item("station")))
                    End While
                    Result = True
                End If
                dtrData.Close()
            End If
        Catch ex As Exception
        Finally
            If Not (cnn Is Nothing) Then
                cnn.Close()
                cnn.Dispose()
            End If
        End Try
        ' The list is made visible after the Try block; a query error has already been swallowed
        ' by then, so this line still runs.
        lstCtrl.Visible = True

        Return Result
    End Function

    ''' <summary>
    ''' Both the client and customer codes must be non-empty, otherwise False is returned without a
    ''' query. Existence is judged by get_customer_info returning any row.
    ''' </summary>
    Public Function Check_Valid_Customer(ByVal Client As String, ByVal Customer As String, ByVal Connect As String) As Boolean
        Dim cnn As OdbcConnection
        Dim dtrData As OdbcDataReader
        Dim Result As Boolean = False

        If Client.Length > 0 And Customer.Length > 0 Then
            Dim param(1) As sp_Parms

            cnn = OpenConnection(Connect)
            Try
                param(0) = New sp_Parms(Client, 50)
                param(1) = New sp_Parms(Customer, 50)
                dtrData = DBQuery(cnn, "get_customer_info ", param, CommandType.StoredProcedure)
                If Not dtrData Is Nothing Then
                    If dtrData.HasRows Then Result = True
                    dtrData.Close()
                End If
            Catch ex As Exception
            Finally
                If Not (cnn Is Nothing) Then
                    cnn.Close()
                    cnn.Dispose()
                End If
            End Try
        End If

        Return Result
    End Function
#End Region

#Region "LOAD STATION"
    ''' <summary>
    ''' An empty string is passed in the station slot of get_warehouse_station, while
    ''' Check_Valid_WhseStation passes a real station there. This loader fills the list with every
    ''' station row returned for the warehouse and type.
    ''' </summary>
    Public Sub Load_WhseStation(ByVal ctlBox As WebControls.ListBox, ByVal Whse As String, ByVal StationType As String, ByVal Connect As String)
        Dim cnn As OdbcConnection = OpenConnection(Connect)
        Dim dtrData As OdbcDataReader
        Dim param() As sp_Parms

        ctlBox.Items.Clear()
        Try
            param = New sp_Parms(2) {}
            param(0) = New sp_Parms(Whse, 50)
            param(1) = New sp_Parms("", 50)
            param(2) = New sp_Parms(StationType, 50)
            ' Retrieve all rows
            dtrData = DBQuery(cnn, "get_warehouse_station ", param, CommandType.StoredProcedure)
            If Not dtrData Is Nothing Then
                While dtrData.Read
                    ctlBox.Items.Add(FieldToString(dtrData.Item("station")))
                End While
                dtrData.Close()
            End If
        Catch ex As Exception
        Finally
            ctlBox.Visible = True
            If Not (cnn Is Nothing) Then
                cnn.Close()
                cnn.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' This makes the same query as Load_WhseStation, but leaves the cleared list box empty and
    ''' returns only the first station, or "" if none.
    ''' </summary>
    Public Function PDA_Get_WhseStation(ByVal ctlBox As WebControls.ListBox, ByVal Whse As String, ByVal StationType As String, ByVal Connect As String) As String
        Dim cnn As OdbcConnection = OpenConnection(Connect)
        Dim dtrData As OdbcDataReader
        Dim param() As sp_Parms
        Dim sResult As String = ""

        ctlBox.Items.Clear()
        Try
            param = New sp_Parms(2) {}
            param(0) = New sp_Parms(Whse, 50)
            param(1) = New sp_Parms("", 50)
            param(2) = New sp_Parms(StationType, 50)
            ' Retrieve all rows
            dtrData = DBQuery(cnn, "get_warehouse_station ", param, CommandType.StoredProcedure)
            If Not dtrData Is Nothing Then
                While dtrData.Read
                    sResult = FieldToString(dtrData.Item("station"))
                    Exit While
                End While
                dtrData.Close()
            End If
        Catch ex As Exception
        Finally
            If Not (cnn Is Nothing) Then
                cnn.Close()
                cnn.Dispose()
            End If
        End Try

        Return sResult

    End Function


    ''' <summary>
    ''' This shares get_warehouse_station with the two routines above but supplies the station. It
    ''' returns True if the procedure returns any row for warehouse, station and type.
    ''' </summary>
    Public Function Check_Valid_WhseStation(ByVal Whse As String, ByVal Station As String, ByVal StationType As String, ByVal Connect As String) As Boolean
        Dim cnn As OdbcConnection = OpenConnection(Connect)
        Dim dtrData As OdbcDataReader
        Dim Result As Boolean = False
        Dim param() As sp_Parms

        Try
            param = New sp_Parms(2) {}
            param(0) = New sp_Parms(Whse, 50)
            param(1) = New sp_Parms(Station, 50)
            param(2) = New sp_Parms(StationType, 50)
            ' Retrieve all rows
            dtrData = DBQuery(cnn, "get_warehouse_station ", param, CommandType.StoredProcedure)
            If Not dtrData Is Nothing Then
                If dtrData.HasRows Then Result = True
                dtrData.Close()
            End If
        Catch ex As Exception
        Finally
            If Not (cnn Is Nothing) Then
                cnn.Close()
                cnn.Dispose()
            End If
        End Try

        Return Result

    End Function


#End Region

End Module
