' Wraps warehouse lookups for zones, locations, pallet numbers, quantity equivalents and item
' search help. Each method opens its own ODBC connection through OpenConnection, runs one stored
' procedure through DBQuery with an sp_Parms array, and closes and disposes the connection in a
' Finally block. Results go straight into a ListBox, DropDownList or DataGrid, or come back as a
' Boolean, String or Double. Exceptions inside the Try blocks are caught and dropped, so a failed
' query looks the same to the caller as an empty result. The item help methods map the search
' option to a procedure name, get matching parameters from Get_Help_Parameters, and the grid
' versions build their tables with Create_HelpTable and also leave them in ghelpTable.
Imports System.Data
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Math
Imports System.Data.Odbc
Imports System.IO
Imports System.Net.Mail

Partial Module modPublic
#Region " Load Function "
    ''' <summary>
    ''' Returns True when get_whse_zone yields at least one row for the warehouse and pick/pack
    ''' flag. It runs the same procedure with the same arguments as the first Load_WhseZone
    ''' overload, so a zone list that would be non-empty is exactly the case reported as valid.
    ''' </summary>
    Public Function Check_Valid_WhseZone(ByVal Whse As String, ByVal PickPack As Boolean, ByVal Connect As String) As Boolean
        Dim MyConnection As OdbcConnection
        ' OpenConnection runs before the Try, so a failure to open propagates to the caller rather
        ' than being swallowed.
        MyConnection = OpenConnection(Connect)
        Dim MyDataReader As OdbcDataReader
        Dim MyParms As sp_Parms()

        ' False is the default for no rows, a Nothing reader, or any exception caught below.
        Check_Valid_WhseZone = False

        Try
            ReDim MyParms(1)
            MyParms(0) = New sp_Parms(Whse, 50)
            MyParms(1) = New sp_Parms(PickPack)
            MyDataReader = DBQuery(MyConnection, "get_whse_zone ", _
                                MyParms, CommandType.StoredProcedure)
            If MyDataReader IsNot Nothing Then
                If MyDataReader.HasRows Then
                    Check_Valid_WhseZone = True
                End If
                MyDataReader.Close()
            End If
        Catch ex As Exception
        Finally
            ' Runs on every path, including after an exception, so the connection never outlives
            ' the call.
            If MyConnection IsNot Nothing Then MyConnection.Close() : MyConnection.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Fills the list box with the "zone" column of every row from get_whse_zone. The box is
    ''' cleared first, so a failed query leaves it empty but still visible.
    ''' </summary>
    Public Sub Load_WhseZone(ByVal ctlBox As ListBox, ByVal Whse As String, ByVal PickPack As Boolean, ByVal Connect As String)
        Dim MyConnection As OdbcConnection
        MyConnection = OpenConnection(Connect)
        Dim MyDataReader As OdbcDataReader
        Dim MyParms As sp_Parms()

        ctlBox.Items.Clear()

        Try
            ReDim MyParms(1)
            MyParms(0) = New sp_Parms(Whse, 50)
            MyParms(1) = New sp_Parms(PickPack)
            MyDataReader = DBQuery(MyConnection, "get_whse_zone ", _
                                MyParms, CommandType.StoredProcedure)
            If MyDataReader IsNot Nothing Then
                Do While MyDataReader.Read()
                    ctlBox.Items.Add(FieldToString(MyDataReader.Item("zone")))
                Loop
                MyDataReader.Close()
            End If
            ' Exit Sub inside Try still runs the Finally block, so the box is shown and the
            ' connection closed on the normal path too.
            Exit Sub
        Catch ex As Exception
        Finally
            ctlBox.Visible = True
            If MyConnection IsNot Nothing Then MyConnection.Close() : MyConnection.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Second overload: lists active zones from zone_active_get, with no pick/pack filter. When
    ''' Whse is omitted, the procedure receives an empty string.
    ''' </summary>
    Public Sub Load_WhseZone(ByVal ctlBox As ListBox, ByVal Connect As String, Optional ByVal Whse As String = "")
        Dim MyConnection As OdbcConnection
        MyConnection = OpenConnection(Connect)
        Dim MyDataReader As OdbcDataReader
        Dim MyParms As sp_Parms()

        ctlBox.Items.Clear()

        Try
            ' A one-element array, because this procedure takes only the warehouse.
            ReDim MyParms(0)
            MyParms(0) = New sp_Parms(Whse, 50)
            MyDataReader = DBQuery(MyConnection, "zone_active_get ", _
                                MyParms, CommandType.StoredProcedure)
            If MyDataReader IsNot Nothing Then
                Do While MyDataReader.Read()
                    ctlBox.Items.Add(FieldToString(MyDataReader.Item("zone")))
                Loop
                MyDataReader.Close()
            End If
            Exit Sub
        Catch ex As Exception
        Finally
            ctlBox.Visible = True
            If MyConnection IsNot Nothing Then MyConnection.Close() : MyConnection.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Lists the preferred locations for a client's item in a warehouse and reports whether any
    ''' were found. The return value is read from the list box itself, so after a caught exception
    ''' it is False with an empty box. Unlike the loaders above, this one does not change the box's
    ''' visibility.
    ''' </summary>
    Public Function Get_Preferred_Product_Loc(ByVal ctlBox As ListBox, ByVal Client As String, _
                                 ByVal Item As String, ByVal Whse As String, _
                                 ByVal Connect As String) As Boolean
        Dim MyConnection As OdbcConnection
        MyConnection = OpenConnection(Connect)
        Dim MyDataReader As OdbcDataReader
        Dim MyParms As sp_Parms()

        ctlBox.Items.Clear()

        Try
            ReDim MyParms(2)
            MyParms(0) = New sp_Parms(Client, 50)
            MyParms(1) = New sp_Parms(Item, 50)
            MyParms(2) = New sp_Parms(Whse, 50)
            MyDataReader = DBQuery(MyConnection, "get_preferred_product_loc ", _
                                   MyParms, CommandType.StoredProcedure)
            If MyDataReader IsNot Nothing Then
                Do While MyDataReader.Read()
                    ctlBox.Items.Add(FieldToString(MyDataReader.Item("location")))
                Loop
                MyDataReader.Close()
            End If
        Catch ex As Exception
        Finally
            If MyConnection IsNot Nothing Then MyConnection.Close() : MyConnection.Dispose()
        End Try

        ' Counts what was added after the Clear above, so it is True only when this call added at
        ' least one location.
        Return ctlBox.Items.Count > 0
    End Function

    Public Function Valid_Location( _
        ByVal Warehouse As String, ByVal Location As String, _
                            ByVal Connect As String) As Boolean
        Dim MyConnection As OdbcConnection
        Dim MyDataReader As OdbcDataReader
        Dim MyParms As sp_Parms()

        Valid_Location = False

        ' A blank warehouse or location counts as invalid without calling the procedure or opening
        ' a connection. Neither argument may be Nothing.
        If Warehouse.Length = 0 OrElse Location.Length = 0 Then Exit Function
        ' The connection is opened only after the blank check, so rejected input never opens a
        ' connection.
        MyConnection = OpenConnection(Connect)

        Try
            ReDim MyParms(1)
            MyParms(0) = New sp_Parms(Warehouse, 50)
            MyParms(1) = New sp_Parms(Location, 50)
            MyDataReader = DBQuery(MyConnection, "valid_location ", _
                                   MyParms, CommandType.StoredProcedure)
            If MyDataReader IsNot Nothing Then
                ' Any returned row counts as valid. Column values are not inspected.
                If MyDataReader.HasRows Then
                    Valid_Location = True
                End If
                MyDataReader.Close()
            End If
        Catch ex As Exception
        Finally
            If MyConnection IsNot Nothing Then MyConnection.Close() : MyConnection.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Fills the box with the "location" column from get_matching_location, called with the
    ''' warehouse as its only parameter. Returns True when at least one location was added.
    ''' </summary>
    Public Function Load_Matching_Location(ByVal ctlBox As ListBox, ByVal Whse As String, _
                                 ByVal Loc As String, ByVal Connect As String) As Boolean
        Dim MyConnection As OdbcConnection
        MyConnection = OpenConnection(Connect)
        Dim MyDataReader As OdbcDataReader
        Dim MyParms As sp_Parms()

        ctlBox.Items.Clear()

        Try
            ReDim MyParms(0)
            MyParms(0) = New sp_Parms(Whse, 50)
            MyDataReader = DBQuery(MyConnection, "get_matching_location ", _
                                   MyParms, CommandType.StoredProcedure)
            If MyDataReader IsNot Nothing Then
                Do While MyDataReader.Read()
                    ctlBox.Items.Add(FieldToString(MyDataReader.Item("location")))
                Loop
                MyDataReader.Close()
            End If
        Catch ex As Exception
        Finally
            ctlBox.Visible = True
            If MyConnection IsNot Nothing Then MyConnection.Close() : MyConnection.Dispose()
        End Try
        ' Repeats the Finally assignment. Either one alone keeps the box visible on every path
        ' that reaches the Return.
        ctlBox.Visible = True
        Return ctlBox.Items.Count > 0
    End Function

    ''' <summary>
    ''' Lists candidate putaway locations for an item, given client, warehouse, current location and
    ''' grade. The five parameters are passed in that order to get_item_putaway_location, which
    ''' binds them by position, so the order must stay in step with the procedure.
    ''' </summary>
    Public Sub Load_Putaway_Location(ByVal ctlBox As ListBox, ByVal Client As String, _
                                     ByVal Item As String, ByVal Warehouse As String, _
                                     ByVal Location As String, ByVal Grade As String, _
                                     ByVal Connect As String)
        Dim MyConnection As OdbcConnection
        MyConnection = OpenConnection(Connect)
        Dim MyDataReader As OdbcDataReader
        Dim MyParms As sp_Parms()

        ctlBox.Items.Clear()

        Try
            ReDim MyParms(4)
            MyParms(0) = New sp_Parms(Client, 50)
            MyParms(1) = New sp_Parms(Item, 50)
            MyParms(2) = New sp_Parms(Warehouse, 50)
            MyParms(3) = New sp_Parms(Location, 50)
            MyParms(4) = New sp_Parms(Grade, 50)
            MyDataReader = DBQuery(MyConnection, "get_item_putaway_location ", _
                                   MyParms, CommandType.StoredProcedure)
            If MyDataReader IsNot Nothing Then
                Do While MyDataReader.Read()
                    ctlBox.Items.Add(FieldToString(MyDataReader.Item("location")))
                Loop
                MyDataReader.Close()
            End If
        Catch ex As Exception
        Finally
            ctlBox.Visible = True
            If MyConnection IsNot Nothing Then MyConnection.Close() : MyConnection.Dispose()
        End Try
        ctlBox.Visible = True
    End Sub

    ''' <summary>
    ''' Asks get_new_pallet_no for a pallet number for a warehouse location, client and customer.
    ''' Only the first row's "pallet" value is used. If no row comes back or an exception occurs, an
    ''' empty string is returned.
    ''' </summary>
    Public Function New_Pallet_No(ByVal Warehouse As String, ByVal Location As String, ByVal Client As String, _
                               ByVal Customer As String, ByVal Connect As String) As String
        Dim MyConnection As OdbcConnection
        MyConnection = OpenConnection(Connect)
        Dim MyDataReader As OdbcDataReader
        Dim MyParms As sp_Parms()
        Dim Pallet_No As String

        Pallet_No = ""

        Try
            ReDim MyParms(3)
            MyParms(0) = New sp_Parms(Warehouse, 50)
            MyParms(1) = New sp_Parms(Location, 50)
            MyParms(2) = New sp_Parms(Client, 50)
            MyParms(3) = New sp_Parms(Customer, 50)
            MyDataReader = DBQuery(MyConnection, "get_new_pallet_no ", _
                                   MyParms, CommandType.StoredProcedure)
            If MyDataReader IsNot Nothing Then
                If MyDataReader.HasRows Then
                    ' HasRows guarantees this first Read succeeds, so Item can be read without
                    ' checking its result.
                    MyDataReader.Read()
                    Pallet_No = FieldToString(MyDataReader.Item("pallet"))
                End If
                MyDataReader.Close()
            End If
        Catch ex As Exception
        Finally
            If MyConnection IsNot Nothing Then MyConnection.Close() : MyConnection.Dispose()
        End Try

        Return Pallet_No

    End Function
    ''' <summary>
    ''' Returns the "pallet" value from get_next_pallet_no with its last character removed. When
    ''' several rows come back, the loop keeps only the last one.
    ''' </summary>
    Public Function Get_Next_Pallet_Label(ByVal Client As String, _
                               ByVal Customer As String, ByVal Connect As String) As String
        Dim MyConnection As OdbcConnection
        MyConnection = OpenConnection(Connect)
        Dim MyDataReader As OdbcDataReader
        Dim MyParms As sp_Parms()
        Dim Pallet_No As String

        Pallet_No = ""

        Try
            ReDim MyParms(1)
            MyParms(0) = New sp_Parms(Client, 50)
            MyParms(1) = New sp_Parms(Customer, 50)
            MyDataReader = DBQuery(MyConnection, "get_next_pallet_no ", _
                                   MyParms, CommandType.StoredProcedure)
            If MyDataReader IsNot Nothing Then
                Do While MyDataReader.Read()
                    Pallet_No = FieldToString(MyDataReader.Item("pallet"))
                Loop
                MyDataReader.Close()
            End If
        Catch ex As Exception
        Finally
            If MyConnection IsNot Nothing Then MyConnection.Close() : MyConnection.Dispose()
        End Try

        ' Guards the Substring below, because Length - 1 would be -1 for an empty result and
        ' Substring would throw.
        If Pallet_No.Length = 0 Then Return Pallet_No
        ' Drops exactly one trailing character: a 7-character value returns its first 6
        ' characters, and a 1-character value returns an empty string.
        Return Pallet_No.Substring(0, Pallet_No.Length - 1)

    End Function

    ''' <summary>
    ''' Converts Qty in UOM together with Qty2 in UOM2 into a single equivalent quantity, using
    ''' get_equivalent_qty for the client, item and packing. The function variable is never set
    ''' before the loop, so with no rows or a caught exception the result is the Double default of
    ''' 0. With several rows, the last row's value wins.
    ''' </summary>
    Public Function Computed_Equivalent_Qty(ByVal Client As String, ByVal Item As String, ByVal Packing As String, _
                                      ByVal UOM As String, ByVal Qty As Double, ByVal UOM2 As String, ByVal Qty2 As Double, _
                                      ByVal Connect As String) As Double
        Dim MyConnection As OdbcConnection
        MyConnection = OpenConnection(Connect)
        Dim MyDataReader As OdbcDataReader
        Dim MyParms As sp_Parms()
        Try
            ' Seven parameters in procedure order. Packing comes last even though it is the third
            ' argument of this function.
            ReDim MyParms(6)
            MyParms(0) = New sp_Parms(Client, 50)
            MyParms(1) = New sp_Parms(Item, 50)
            MyParms(2) = New sp_Parms(UOM, 50)
            MyParms(3) = New sp_Parms(Qty)
            MyParms(4) = New sp_Parms(UOM2, 50)
            MyParms(5) = New sp_Parms(Qty2)
            MyParms(6) = New sp_Parms(Packing, 50)
            MyDataReader = DBQuery(MyConnection, "get_equivalent_qty ", MyParms, CommandType.StoredProcedure)
            If MyDataReader IsNot Nothing Then
                Do While MyDataReader.Read()
                    Computed_Equivalent_Qty = FieldToNumber(MyDataReader.Item("equivalent_qty"))
                Loop
                MyDataReader.Close()
            End If
        Catch ex As Exception
        Finally
            If MyConnection IsNot Nothing Then MyConnection.Close() : MyConnection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Builds an empty table named "Help List" with one String column per name, in array order. An
    ''' empty array gives a table with no columns. A repeated name makes Columns.Add throw, because
    ''' DataColumnCollection requires unique names.
    ''' </summary>
    Public Function Create_HelpTable(ByVal Column As String()) As DataTable
        Dim Col As Integer
        Dim newDataTable As New DataTable("Help List")
        Dim newColumn As DataColumn
        For Col = 0 To Column.GetLength(0) - 1
            newColumn = New DataColumn(Column(Col), GetType(String))
            newDataTable.Columns.Add(newColumn)
        Next
        Return newDataTable
    End Function
    ''' <summary>
    ''' Builds a "Help List" table with NoColumn unnamed, read-only String columns. DataTable gives
    ''' them default names (Column1, Column2, …). Zero or a negative count gives no columns.
    ''' </summary>
    Public Function Create_HelpTable(ByVal NoColumn As Integer) As DataTable
        ' Create new DataTable instance.
        Dim newDataTable As New DataTable("Help List")
        ' Create new DataColumn instance.
        Dim Col As Integer
        Dim newColumn As DataColumn
        Col = 0
        ' This For statement reassigns Col from 0 on its own.
        For Col = 0 To NoColumn - 1
            newColumn = New DataColumn()
            newColumn.DataType = System.Type.GetType("System.String")
            newColumn.ReadOnly = True
            ' Add column to the DataColumnCollection.
            newDataTable.Columns.Add(newColumn)
        Next
        Return newDataTable
    End Function

    ''' <summary>
    ''' Fills a drop-down with matching items, reading whichever reader column the field argument
    ''' names. A blank entry is added first, so the list is never empty and its first choice is
    ''' blank. The search option picks the procedure, case-insensitively: "d" →
    ''' get_item_by_description, "A" → get_alternate_code2, and any unlisted option →
    ''' get_matching_product.
    ''' </summary>
    Public Sub Help_Item(ByVal ctl As DropDownList, ByVal Client As String, ByVal SearchOption As String, _
                         ByVal item As String, ByVal Status As String, ByVal User As String, ByVal field As String, ByVal Connect As String)
        Dim MyConnection As OdbcConnection
        MyConnection = OpenConnection(Connect)
        ctl.Items.Clear()
        ' The blank item goes in before the query, so it stays at index 0 even when the query
        ' fails.
        ctl.Items.Add("")

        Dim MyReader As OdbcDataReader
        Dim SP_Name As String = "get_matching_product "
        Select Case SearchOption.ToUpper
            Case "D"
                SP_Name = "get_item_by_description "
            Case "D2"
                SP_Name = "get_item_by_description2 "
            Case "A"
                SP_Name = "get_alternate_code2 "
            Case "M2"
                SP_Name = "get_matching_product2 "
        End Select
        ' Get_Help_Parameters uses the same option string to decide how many parameters to build,
        ' so adding a case to the Select above means checking that function as well.
        Dim MyParms As sp_Parms() = Get_Help_Parameters(Client, SearchOption, item, Status, User)
        Try
            MyReader = DBQuery(MyConnection, SP_Name, MyParms, CommandType.StoredProcedure)

            If MyReader IsNot Nothing Then
                Do While MyReader.Read()
                    ' Reading a column name the procedure does not return throws, and the Catch
                    ' below swallows it. The list is then left with whatever was added before the
                    ' failure.
                    ctl.Items.Add(FieldToString(MyReader.Item(field)))
                Loop
                MyReader.Close()
            End If
        Catch ex As Exception
        Finally
            If MyConnection IsNot Nothing Then MyConnection.Close() : MyConnection.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' ListBox overload: the same procedure choice and parameters as above, but it always lists the
    ''' "item_no" column, adds no blank entry, and returns True when anything was found.
    ''' </summary>
    Public Function Help_Item(ByVal ctl As ListBox, ByVal Client As String, ByVal SearchOption As String, _
                         ByVal item As String, ByVal Status As String, ByVal User As String, ByVal Connect As String) As Boolean
        Dim MyConnection As OdbcConnection
        MyConnection = OpenConnection(Connect)
        ctl.Items.Clear()


        Dim MyReader As OdbcDataReader
        Dim SP_Name As String = "get_matching_product "
        Select Case SearchOption.ToUpper
            Case "D"
                SP_Name = "get_item_by_description "
            Case "D2"
                SP_Name = "get_item_by_description2 "
            Case "A"
                SP_Name = "get_alternate_code2 "
            Case "M2"
                SP_Name = "get_matching_product2 "
        End Select
        Dim MyParms As sp_Parms() = Get_Help_Parameters(Client, SearchOption, item, Status, User)
        Try
            MyReader = DBQuery(MyConnection, SP_Name, MyParms, CommandType.StoredProcedure)

            If MyReader IsNot Nothing Then
                Do While MyReader.Read()
                    ctl.Items.Add(FieldToString(MyReader.Item("item_no")))
                Loop
                MyReader.Close()
            End If
        Catch ex As Exception
        Finally
            If MyConnection IsNot Nothing Then MyConnection.Close() : MyConnection.Dispose()
        End Try
        Return ctl.Items.Count > 0
    End Function
    ''' <summary>
    ''' Same as the ListBox Help_Item, except that it lists the "description" column. It gives the
    ''' same rows in item-description form.
    ''' </summary>
    Public Function Help_ItemDes(ByVal ctl As ListBox, ByVal Client As String, ByVal SearchOption As String, _
                         ByVal item As String, ByVal Status As String, ByVal User As String, ByVal Connect As String) As Boolean
        Dim MyConnection As OdbcConnection
        MyConnection = OpenConnection(Connect)
        ctl.Items.Clear()


        Dim MyReader As OdbcDataReader
        Dim SP_Name As String = "get_matching_product "
        Select Case SearchOption.ToUpper
            Case "D"
                SP_Name = "get_item_by_description "
            Case "D2"
                SP_Name = "get_item_by_description2 "
            Case "A"
                SP_Name = "get_alternate_code2 "
            Case "M2"
                SP_Name = "get_matching_product2 "
        End Select
        Dim MyParms As sp_Parms() = Get_Help_Parameters(Client, SearchOption, item, Status, User)
        Try
            MyReader = DBQuery(MyConnection, SP_Name, MyParms, CommandType.StoredProcedure)

            If MyReader IsNot Nothing Then
                Do While MyReader.Read()
                    ctl.Items.Add(FieldToString(MyReader.Item("description")))
                Loop
                MyReader.Close()
            End If
        Catch ex As Exception
        Finally
            If MyConnection IsNot Nothing Then MyConnection.Close() : MyConnection.Dispose()
        End Try
        Return ctl.Items.Count > 0
    End Function

    ''' <summary>
    ''' Builds the sp_Parms array for the item help procedures, with its shape chosen by the
    ''' upper-cased option. "D" or "A" gives two parameters (client, pattern). "ASN" or "PO" gives
    ''' six (option, client, pattern, status, extra option value, user). Every other option,
    ''' including "D2", "M2" and empty, gives four (client, pattern, status, user). For example,
    ''' "asn" becomes "ASN" and yields the six-element array.
    ''' </summary>
    Public Function Get_Help_Parameters(ByVal Client As String, ByVal SearchOption As String, ByVal Item As String, ByVal Status As String, ByVal User As String, Optional ByVal SearchOptionParam As String = "") As sp_Parms()
        Dim MyParms As sp_Parms()
        If SearchOption.ToUpper = "D" OrElse SearchOption.ToUpper = "A" Then
            ReDim MyParms(1)
            MyParms(0) = New sp_Parms(Client, 50)
            ' The search text goes through Wildcard and is given size 80, rather than the 50 used
            ' for the other string parameters.
            MyParms(1) = New sp_Parms(Wildcard(Item), 80)
            Return MyParms
        End If

        ' Or evaluates both comparisons. That has no side effect here, because ToUpper only
        ' returns a new string.
        If SearchOption.ToUpper = "ASN" Or SearchOption.ToUpper = "PO" Then
            ReDim MyParms(5)
            MyParms(0) = New sp_Parms(SearchOption, 50)
            MyParms(1) = New sp_Parms(Client, 50)
            MyParms(2) = New sp_Parms(Wildcard(Item), 80)
            MyParms(3) = New sp_Parms(Status, 50)
            ' SearchOptionParam is used only in this branch. The other shapes ignore it.
            MyParms(4) = New sp_Parms(SearchOptionParam, 50)
            MyParms(5) = New sp_Parms(User, 50)
            Return MyParms
        End If

        ReDim MyParms(3)
        MyParms(0) = New sp_Parms(Client, 50)
        MyParms(1) = New sp_Parms(Wildcard(Item), 80)
        MyParms(2) = New sp_Parms(Status, 50)
        MyParms(3) = New sp_Parms(User, 50)
        Return MyParms
    End Function

    ''' <summary>
    ''' Grid overload: runs the chosen search, fills a one-column "Item No" table from the reader's
    ''' "item_no" column, binds it to the grid at page iPage, and returns True when any rows were
    ''' found. This is the only Help_Item that maps "ASN" and "PO" to item_code_help, which matches
    ''' the six-parameter shape Get_Help_Parameters builds for those options.
    ''' </summary>
    Public Function Help_Item(ByVal grd As DataGrid, ByVal Client As String, _
                              ByVal SearchOption As String, _
                              ByVal item As String, ByVal Status As String, ByVal User As String, _
                              ByVal iPage As Integer, _
                              ByVal Connect As String, Optional ByVal SearchOptionParam As String = "") As Boolean

        Dim MyConnection As OdbcConnection
        Dim MyDataTable As DataTable
        Dim MyColumn As String() = {"Item No"}
        Dim MyDataReader As OdbcDataReader
        Dim MyParms As sp_Parms()
        Dim MyDataRow As DataRow
        MyConnection = OpenConnection(Connect)
        MyDataTable = Create_HelpTable(MyColumn)

        ' Unbinding and clearing the selection before the query means a failed search shows an
        ' empty grid with no row left selected from an earlier search.
        grd.DataSource = Nothing : grd.SelectedIndex = -1 : grd.DataBind()

        Dim SP_Name As String = "get_matching_product "
        Select Case SearchOption.ToUpper
            Case "D"
                SP_Name = "get_item_by_description "
            Case "D2"
                SP_Name = "get_item_by_description2 "
            Case "A"
                SP_Name = "get_alternate_code2 "
            Case "M2"
                SP_Name = "get_matching_product2 "
            Case "ASN", "PO"
                SP_Name = "item_code_help "
        End Select
        MyParms = Get_Help_Parameters(Client, SearchOption, item, Status, User, SearchOptionParam)
        Try
            MyDataReader = DBQuery(MyConnection, SP_Name, MyParms, CommandType.StoredProcedure)

            If MyDataReader IsNot Nothing Then
                Do While MyDataReader.Read()
                    MyDataRow = MyDataTable.NewRow()
                    MyDataRow("Item No") = FieldToString(MyDataReader.Item("item_no"))
                    MyDataTable.Rows.Add(MyDataRow)
                Loop
                MyDataReader.Close()
            End If
        Catch ex As Exception
        Finally
            If MyConnection IsNot Nothing Then MyConnection.Close() : MyConnection.Dispose()
        End Try
        ' The table is also stored in the shared ghelpTable, so any later reader of that field
        ' sees the result of the most recent grid search, whether it was for items or
        ' descriptions.
        ghelpTable = MyDataTable
        grd.DataSource = MyDataTable
        ' The page index is set before DataBind. When the grid pages, an index beyond the page
        ' count of the new data makes DataBind throw, and this call has no Try around it.
        grd.CurrentPageIndex = iPage
        grd.DataBind()
        grd.Visible = True
        ' Counts table rows, not grid items, so the result reflects the whole search and not just
        ' the page shown.
        Return MyDataTable.Rows.Count > 0
    End Function
    ''' <summary>
    ''' Description twin of the grid Help_Item: same procedure choice, parameters and binding, but
    ''' it fills a single "Description" column from the reader's "description" field and likewise
    ''' replaces ghelpTable.
    ''' </summary>
    Public Function Help_Item_Desc(ByVal grd As DataGrid, ByVal Client As String, ByVal SearchOption As String, _
                              ByVal item As String, ByVal Status As String, ByVal User As String, _
                              ByVal iPage As Integer, ByVal Connect As String, Optional ByVal SearchOptionParam As String = "") As Boolean

        Dim MyConnection As OdbcConnection
        Dim MyDataTable As DataTable
        Dim MyColumn As String() = {"Description"}
        Dim MyDataReader As OdbcDataReader
        Dim MyParms As sp_Parms()
        Dim MyDataRow As DataRow
        MyConnection = OpenConnection(Connect)
        MyDataTable = Create_HelpTable(MyColumn)

        grd.DataSource = Nothing : grd.SelectedIndex = -1 : grd.DataBind()

        Dim SP_Name As String = "get_matching_product "
        Select Case SearchOption.ToUpper
            Case "D"
                SP_Name = "get_item_by_description "
            Case "D2"
                SP_Name = "get_item_by_description2 "
            Case "A"
                SP_Name = "get_alternate_code2 "
            Case "M2"
                SP_Name = "get_matching_product2 "
            Case "ASN", "PO"
                SP_Name = "item_code_help "
        End Select
        MyParms = Get_Help_Parameters(Client, SearchOption, item, Status, User, SearchOptionParam)
        Try
            MyDataReader = DBQuery(MyConnection, SP_Name, MyParms, CommandType.StoredProcedure)

            If MyDataReader IsNot Nothing Then
                Do While MyDataReader.Read()
                    MyDataRow = MyDataTable.NewRow()
                    MyDataRow("Description") = FieldToString(MyDataReader.Item("description"))
                    MyDataTable.Rows.Add(MyDataRow)
                Loop
                MyDataReader.Close()
            End If
        Catch ex As Exception
        Finally
            If MyConnection IsNot Nothing Then MyConnection.Close() : MyConnection.Dispose()
        End Try
        ghelpTable = MyDataTable
        grd.DataSource = MyDataTable
        grd.CurrentPageIndex = iPage
        grd.DataBind()
        grd.Visible = True
        Return MyDataTable.Rows.Count > 0
    End Function
#End Region

End Module
