' Item-level lookups and checks for web pages, each opening its own ODBC connection, calling a
' stored procedure or a parameterised query, and copying results into a control, a string, a
' number, a Boolean or an ArrayList. Inputs go in as sp_Parms arrays whose order must match the
' procedure's parameter order, and DBQuery returns a reader that is read and closed inside the
' Try. In every routine the Catch is empty and the Finally closes and disposes the connection. So
' a database or column error leaves the caller with the routine's starting default (empty string,
' 1, True, False, "NN" or an empty list), not an exception. No state is shared between calls.
Imports System.Data.Odbc
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls.WebControl

Partial Module modPublic


    ''' <summary>
    ''' Fills the list box with the "maker" column of each row from get_product_owner, in reader
    ''' order, after clearing old entries.
    ''' </summary>
    Public Sub Load_Owner(ByRef ctlBox As ListBox, ByVal sClient As String, ByVal sItem As String, ByVal connect As String)

        Dim conn As OdbcConnection = OpenConnection(connect)
        ctlBox.Items.Clear()

        Try

            Dim param(1) As sp_Parms
            param(0) = New sp_Parms(sClient, 50)
            param(1) = New sp_Parms(sItem.ToString, 50)

            ' Parameter order is client then item; the procedure name carries a trailing space, as
            ' in the other calls here.
            Dim rst As OdbcDataReader = DBQuery(conn, "get_product_owner ", param, CommandType.StoredProcedure)
            If rst IsNot Nothing Then
                Do While rst.Read
                    ctlBox.Items.Add(FieldToString(rst("maker")))
                Loop
                rst.Close()
            End If

        Catch ex As Exception
        Finally
            ' Runs in Finally, so the box is shown even when the query fails and the list is left
            ' empty.
            ctlBox.Visible = True
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Builds a throwaway ListBox through Load_UOM and tests membership with FindByValue, which
    ''' needs an exact, case-sensitive match. An empty UOM skips the test and counts as valid, so ""
    ''' for item "A" returns True whatever units exist.
    ''' </summary>
    Public Function Check_Valid_UOM(ByVal Client As String, ByVal Item As String, ByVal UOM As String, ByVal Connect As String) As Boolean

        Dim conn As OdbcConnection = OpenConnection(Connect)
        Dim grp As ListBox = New ListBox
        Call Load_UOM(grp, Client, Item, Connect)
        If conn IsNot Nothing Then conn.Close() : conn.Dispose()
        ' An empty unit means no unit was entered, which is accepted here.
        If UOM.Length > 0 Then
            If grp.Items.FindByValue(UOM) Is Nothing Then
                Return False
            End If
        End If

        Return True

    End Function


    ''' <summary>
    ''' Validates a whole/loose quantity pair against the item's unit list, then applies the
    ''' quantity rules in order, failing on the first rule broken. Example: WholeQty 2 with a listed
    ''' WholeUOM, LooseQty 0 with LooseUOM "" passes every check and returns True. WholeQty 0,
    ''' LooseQty 3, LooseUOM "" returns False at the loose-unit rule.
    ''' </summary>
    Public Function Valid_Qty_UOM(ByVal Client As String, ByVal Item As String, ByVal WholeUOM As String, ByVal WholeQty As Double, ByVal LooseUOM As String, ByVal LooseQty As Double, ByVal Connect As String) As Boolean

        Dim conn As OdbcConnection = OpenConnection(Connect)
        Dim grp As ListBox = New ListBox
        Call Load_UOM(grp, Client, Item, Connect)
        If conn IsNot Nothing Then conn.Close() : conn.Dispose()
        ' Each non-empty unit must be one of the item's units; an empty one is checked later
        ' against its quantity.
        If WholeUOM.Length > 0 Then
            If grp.Items.FindByValue(WholeUOM) Is Nothing Then
                Return False
            End If
        End If

        If LooseUOM.Length > 0 Then
            If grp.Items.FindByValue(LooseUOM) Is Nothing Then
                Return False
            End If
        End If

        ' Or and And here do not short-circuit, so both sides are always evaluated; only plain
        ' numeric comparisons are involved.
        If WholeQty < 0 Or LooseQty < 0 Then
            Return False
        End If

        ' At least one of the two quantities must be positive; 0 and 0 is rejected.
        If WholeQty = 0 And LooseQty = 0 Then
            Return False
        End If

        ' A positive quantity needs a unit beside it, but a unit with quantity 0 is allowed.
        If WholeQty > 0 And WholeUOM.Length = 0 Then
            Return False
        End If

        If LooseQty > 0 And LooseUOM.Length = 0 Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' DropDownList version: the list is cleared and given a blank first entry before the rows from
    ''' get_item_control are appended. Index 0 is therefore always the empty choice, even when the
    ''' query fails. Unlike the ListBox overload, it leaves Visible untouched.
    ''' </summary>
    Public Sub Load_Item_Control(ByRef ctlBox As DropDownList, ByVal sClient As String, ByVal sItem As String, ByVal sAttribute As String, ByVal connect As String)

        Dim conn As OdbcConnection = OpenConnection(connect)
        ctlBox.Items.Clear()
        ctlBox.Items.Add("")

        Try

            ' Client, item and attribute are passed in that order; each returned row supplies one
            ' "attribute" value.
            Dim param(2) As sp_Parms
            param(0) = New sp_Parms(sClient, 50)
            param(1) = New sp_Parms(sItem.ToString, 50)
            param(2) = New sp_Parms(sAttribute.ToString, 50)

            Dim rst As OdbcDataReader = DBQuery(conn, "get_item_control ", param, CommandType.StoredProcedure)
            If rst IsNot Nothing Then
                Do While rst.Read
                    ctlBox.Items.Add(FieldToString(rst("attribute")))
                Loop
                rst.Close()
            End If

        Catch ex As Exception
        Finally
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' ListBox version of the same lookup. There is no blank first entry, and the box is made
    ''' visible in Finally whether or not the query succeeded.
    ''' </summary>
    Public Sub Load_Item_Control(ByRef ctlBox As ListBox, ByVal sClient As String, ByVal sItem As String, ByVal sAttribute As String, ByVal connect As String)

        Dim conn As OdbcConnection = OpenConnection(connect)
        ctlBox.Items.Clear()

        Try

            Dim param(2) As sp_Parms
            param(0) = New sp_Parms(sClient, 50)
            param(1) = New sp_Parms(sItem.ToString, 50)
            param(2) = New sp_Parms(sAttribute.ToString, 50)

            Dim rst As OdbcDataReader = DBQuery(conn, "get_item_control ", param, CommandType.StoredProcedure)
            If rst IsNot Nothing Then
                Do While rst.Read
                    ctlBox.Items.Add(FieldToString(rst("attribute")))
                Loop
                rst.Close()
            End If

        Catch ex As Exception
        Finally
            ctlBox.Visible = True
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Lists item numbers matching the filters and returns True only if at least one was added. A
    ''' failed query also returns False, because the box was cleared before the Try.
    ''' </summary>
    Public Function Load_Matching_Item(ByRef ctlBox As ListBox, ByVal User As String, ByVal Client As String, ByVal Match As String, ByVal ProdGrp As String, ByVal Category As String, ByVal SubCatg As String, ByVal Level1 As String, ByVal Level2 As String, ByVal Level3 As String, ByVal Level4 As String, ByVal Level5 As String, ByVal Connect As String) As Boolean

        Dim conn As OdbcConnection = OpenConnection(Connect)
        Dim foundrow As Boolean = False

        ctlBox.Items.Clear()
        Try
            ' Twelve positional parameters. Slot 2 is always sent as an empty string, and Match
            ' goes last even though it comes third in the signature, so the array order, not the
            ' argument order, must follow the procedure.
            Dim param(11) As sp_Parms
            param(0) = New sp_Parms(User, 50)
            param(1) = New sp_Parms(Client, 50)
            param(2) = New sp_Parms("", 50)
            param(3) = New sp_Parms(ProdGrp, 50)
            param(4) = New sp_Parms(Category, 50)
            param(5) = New sp_Parms(SubCatg, 50)
            param(6) = New sp_Parms(Level1, 50)
            param(7) = New sp_Parms(Level2, 50)
            param(8) = New sp_Parms(Level3, 50)
            param(9) = New sp_Parms(Level4, 50)
            param(10) = New sp_Parms(Level5, 50)
            param(11) = New sp_Parms(Match, 50)

            Dim rst As OdbcDataReader = DBQuery(conn, "get_matching_item ", param, CommandType.StoredProcedure)
            If rst IsNot Nothing Then
                Do While rst.Read
                    ctlBox.Items.Add(FieldToString(rst("item_no")))
                Loop
                rst.Close()
            End If

        Catch ex As Exception
        Finally
            ctlBox.Visible = True
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
            End If

        End Try

        ' The count is read after Finally, so it reflects only rows added in this call.
        Return ctlBox.Items.Count > 0

    End Function

    ''' <summary>
    ''' Unlike its neighbours, this runs inline SQL against product_master, matching on description
    ''' rather than item number. It returns the named column from the first matching row. Attribute
    ''' must be one of client, item_no or description; any other name throws inside the Try and
    ''' yields "".
    ''' </summary>
    Public Function Get_ItemCode(ByVal Client As String, ByVal Item As String, ByVal Attribute As String, ByVal Connect As String) As String

        Dim conn As OdbcConnection = OpenConnection(Connect)
        Dim rst As OdbcDataReader = Nothing
        Dim sCode As String = ""

        Try
            ' ODBC binds "?" markers by position, not name, so the description parameter must be
            ' added before the client parameter.
            Dim sSQL As String = "select client, item_no, description from product_master where description = ? and client = ?"
            Dim sCmd As OdbcCommand = New OdbcCommand(sSQL, conn)
            sCmd.CommandType = CommandType.Text
            ' If(x, "") turns a Nothing argument into an empty string before binding.
            sCmd.Parameters.AddWithValue("description", If(Item, ""))
            sCmd.Parameters.AddWithValue("client", If(Client, ""))
            rst = sCmd.ExecuteReader
            ' The result of Read is not tested. When no row matches, reading the column throws,
            ' the Catch swallows it, and sCode stays "".
            rst.Read()
            sCode = FieldToString(rst(Attribute))
            rst.Close()
        Catch ex As Exception
        Finally
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
            End If
        End Try

        Return sCode

    End Function

    ''' <summary>
    ''' Generic reader for one column of get_product_info's first row; the column name comes from
    ''' the caller. IsBondedItem and IsBlocked build on it. An unknown column or missing item gives
    ''' "".
    ''' </summary>
    Public Function Get_ItemAttribute(ByVal Client As String, ByVal Item As String, ByVal Attribute As String, ByVal Connect As String) As String

        Dim conn As OdbcConnection = OpenConnection(Connect)
        Dim rst As OdbcDataReader
        Dim sCode As String = ""

        Try
            Dim param(1) As sp_Parms
            param(0) = New sp_Parms(Client, 50)
            param(1) = New sp_Parms(Item, 50)

            rst = DBQuery(conn, "get_product_info ", param, CommandType.StoredProcedure)
            If rst IsNot Nothing Then
                ' HasRows guards the Read, so an item with no row returns "" without raising.
                If rst.HasRows Then
                    rst.Read()
                    sCode = FieldToString(rst(Attribute))
                End If
                rst.Close()
            End If

        Catch ex As Exception
        Finally
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
            End If

        End Try

        Return sCode

    End Function

    ''' <summary>
    ''' Trims and upper-cases before comparing, so " y " counts as bonded; "" from a failed lookup
    ''' gives False.
    ''' </summary>
    Public Function IsBondedItem(ByVal Client As String, ByVal Item As String, ByVal connect As String) As Boolean

        Dim sCode As String = Get_ItemAttribute(Client, Item, "bonded_flag", connect)
        ' Example: a bonded_flag of "y " becomes "Y" and returns True, while "N" or "" returns
        ' False.
        Return sCode.Trim.ToUpper = "Y"

    End Function

    ''' <summary>
    ''' Blocked only when status, trimmed and upper-cased, is exactly "BLOCK ALL"; any other status,
    ''' or a failed lookup, returns False.
    ''' </summary>
    Public Function IsBlocked(ByVal Client As String, ByVal Item As String, ByVal Connect As String) As Boolean

        Dim sCode As String = Get_ItemAttribute(Client, Item, "status", Connect)
        Return sCode.Trim.ToUpper = "BLOCK ALL"

    End Function

    ''' <summary>
    ''' Returns the "uom" column from the first row of get_whole_uom, or "" when there is no row or
    ''' the call fails.
    ''' </summary>
    Public Function Get_WholeUOM(ByVal Client As String, ByVal Item As String, ByVal Connect As String) As String

        Dim conn As OdbcConnection = OpenConnection(Connect)
        Dim rst As OdbcDataReader
        Dim sCode As String = ""

        Try
            Dim param(1) As sp_Parms
            param(0) = New sp_Parms(Client, 50)
            param(1) = New sp_Parms(Item, 50)

            rst = DBQuery(conn, "get_whole_uom ", param, CommandType.StoredProcedure)
            If rst IsNot Nothing Then
                If rst.HasRows Then
                    rst.Read()
                    sCode = FieldToString(rst("uom"))
                End If
                rst.Close()
            End If

        Catch ex As Exception
        Finally
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
            End If

        End Try

        Return sCode

    End Function

    ''' <summary>
    ''' Runs shelf_life_warning for a receipt and expiry date. The result is either an empty list
    ''' (no row or failure) or four strings, in fixed index order: 0 status, 1 grade, 2 message, 3
    ''' second message. Callers must check Count before indexing.
    ''' </summary>
    Public Function ShelfLiveCheck(ByVal sClient As String, ByVal sItem As String, ByVal sReceipt As String, ByVal dExpiry As Date, ByVal Connect As String, ByVal userID As String) As ArrayList

        Dim conn As OdbcConnection = OpenConnection(Connect)
        Dim msg As New ArrayList()

        Try
            Dim param(4) As sp_Parms
            param(0) = New sp_Parms(sClient, 50)
            param(1) = New sp_Parms(sItem, 50)
            param(2) = New sp_Parms(sReceipt, 50)
            ' The date goes in through the one-argument sp_Parms constructor, unlike the string
            ' parameters, which pass 50.
            param(3) = New sp_Parms(dExpiry)
            param(4) = New sp_Parms(userID, 50)

            Dim rst As OdbcDataReader = DBQuery(conn, "shelf_life_warning ", param, CommandType.StoredProcedure)
            If rst IsNot Nothing Then
                If rst.HasRows Then
                    rst.Read()
                    ' Only the first row is read; the order of the Add calls fixes the indexes
                    ' callers rely on.
                    msg.Add(FieldToString(rst("SQLstatus")))
                    msg.Add(FieldToString(rst("grade")))
                    msg.Add(FieldToString(rst("SQLmsg")))
                    msg.Add(FieldToString(rst("SQLmsg2")))
                End If
                rst.Close()
            End If

        Catch ex As Exception
        Finally
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
            End If

        End Try

        Return msg


    End Function

    ''' <summary>
    ''' Returns "shelf_life" from product_shelf_life_get as text, not a number, so callers must
    ''' convert it; "" means no row or a failed call.
    ''' </summary>
    Public Function ShelfLife(ByVal Client As String, ByVal Item As String, ByVal Connect As String) As String

        Dim conn As OdbcConnection = OpenConnection(Connect)
        Dim rst As OdbcDataReader
        Dim sCode As String = ""

        Try
            Dim param(1) As sp_Parms
            param(0) = New sp_Parms(Client, 50)
            param(1) = New sp_Parms(Item, 50)

            rst = DBQuery(conn, "product_shelf_life_get ", param, CommandType.StoredProcedure)
            If rst IsNot Nothing Then
                If rst.HasRows Then
                    rst.Read()
                    sCode = FieldToString(rst("shelf_life"))
                End If
                rst.Close()
            End If

        Catch ex As Exception
        Finally
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
            End If

        End Try

        Return sCode

    End Function

    ''' <summary>
    ''' Same pattern as Get_WholeUOM but through get_lowest_uom; "" when nothing is found.
    ''' </summary>
    Public Function Get_LowestUOM(ByVal Client As String, ByVal Item As String, ByVal Connect As String) As String

        Dim conn As OdbcConnection = OpenConnection(Connect)
        Dim rst As OdbcDataReader
        Dim sCode As String = ""

        Try
            Dim param(1) As sp_Parms
            param(0) = New sp_Parms(Client, 50)
            param(1) = New sp_Parms(Item, 50)

            rst = DBQuery(conn, "get_lowest_uom ", param, CommandType.StoredProcedure)
            If rst IsNot Nothing Then
                If rst.HasRows Then
                    rst.Read()
                    sCode = FieldToString(rst("uom"))
                End If
                rst.Close()
            End If

        Catch ex As Exception
        Finally
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
            End If

        End Try

        Return sCode

    End Function

    ''' <summary>
    ''' Returns luom_equivalent from get_packing_qty's first row, converted by FieldToNumber. Only
    ''' client and item are sent to the procedure.
    ''' </summary>
    Public Function Get_Packing_Qty(ByVal Client As String, ByVal Item As String, ByVal Packing As String, ByVal Connect As String) As Double

        Dim conn As OdbcConnection = OpenConnection(Connect)
        Dim rst As OdbcDataReader
        ' Starts at 1, so a missing row or failed call returns 1, leaving quantities unchanged
        ' when multiplied or divided by it.
        Dim sCode As Double = 1

        Try
            Dim param(1) As sp_Parms
            param(0) = New sp_Parms(Client, 50)
            param(1) = New sp_Parms(Item, 50)

            rst = DBQuery(conn, "get_packing_qty ", param, CommandType.StoredProcedure)
            If rst IsNot Nothing Then
                If rst.HasRows Then
                    rst.Read()
                    sCode = FieldToNumber(rst("luom_equivalent"))
                End If
                rst.Close()
            End If

        Catch ex As Exception
        Finally
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
            End If

        End Try

        Return sCode

    End Function

    ''' <summary>
    ''' Required True gives a white background and enables the control; False greys it to #CED0D0
    ''' and disables it. The three overloads apply the same rule to different control types.
    ''' </summary>
    Public Sub Set_Attributes(ByVal txtCtrl As DropDownList, ByVal Required As Boolean)

        Dim white As String = "white"
        Dim notAllowed As String = "#CED0D0"

        ' IIf returns Object, and both branches are plain strings, so the style value is one of
        ' the two colours.
        txtCtrl.Style("background-color") = IIf(Required, white, notAllowed)
        txtCtrl.Enabled = Required
    End Sub

    Public Sub Set_Attributes(ByVal txtCtrl As TextBox, ByVal Required As Boolean)

        Dim white As String = "white"
        Dim notAllowed As String = "#CED0D0"

        txtCtrl.Style("background-color") = IIf(Required, white, notAllowed)
        txtCtrl.Enabled = Required
    End Sub

    ''' <summary>
    ''' HTML input controls have Disabled instead of Enabled, so the flag is inverted here to keep
    ''' the same meaning for Required.
    ''' </summary>
    Public Sub Set_Attributes(ByVal txtCtrl As HtmlInputControl, ByVal Required As Boolean)

        Dim white As String = "white"
        Dim notAllowed As String = "#CED0D0"

        txtCtrl.Style("background-color") = IIf(Required, white, notAllowed)
        txtCtrl.Disabled = Not Required

    End Sub

    ''' <summary>
    ''' Starts True and turns False only when the customer's first row has price_type exactly "NA";
    ''' the comparison is case-sensitive and untrimmed. No row, or a failed call, leaves pricing
    ''' active.
    ''' </summary>
    Public Function Price_Activate(ByVal Client As String, ByVal Customer As String, ByVal Connect As String) As Boolean

        Dim conn As OdbcConnection = OpenConnection(Connect)
        Dim value As Boolean = True

        Try
            Dim param(1) As sp_Parms
            param(0) = New sp_Parms(Client, 50)
            param(1) = New sp_Parms(Customer, 50)

            Dim rst As OdbcDataReader = DBQuery(conn, "check_customer_pricetype ", param, CommandType.StoredProcedure)
            If rst IsNot Nothing Then
                If rst.HasRows Then
                    rst.Read()
                    ' Example: "NA" returns False, while "na", "NA " or "" all return True.
                    If FieldToString(rst("price_type")) = "NA" Then
                        value = False
                    End If
                End If
                rst.Close()
            End If

        Catch ex As Exception
        Finally
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
            End If
        End Try

        Return value

    End Function

    ''' <summary>
    ''' Flattens every row of get_selling_price into one ArrayList as alternating pairs. Two rows
    ''' give four entries: 0 currency, 1 unit price, 2 currency, 3 unit price. Prices are kept as
    ''' strings, and an empty list means no price or a failed call.
    ''' </summary>
    Public Function Item_Selling_Price(ByVal Client As String, ByVal customer As String, ByVal Item As String, ByVal Connect As String) As ArrayList

        Dim conn As OdbcConnection = OpenConnection(Connect)
        Dim lst As New ArrayList()

        Try
            Dim param(2) As sp_Parms
            param(0) = New sp_Parms(Client, 50)
            param(1) = New sp_Parms(customer, 50)
            param(2) = New sp_Parms(Item, 50)

            Dim rst As OdbcDataReader = DBQuery(conn, "get_selling_price ", param, CommandType.StoredProcedure)
            If rst IsNot Nothing Then
                Do While rst.Read
                    ' Currency must be added before price on every row, or callers stepping
                    ' through the list by twos would pair the wrong values.
                    lst.Add(FieldToString(rst("currency")))
                    lst.Add(FieldToString(rst("unit_price")))
                Loop
                rst.Close()
            End If

        Catch ex As Exception
        Finally
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
            End If
        End Try

        Return lst

    End Function

    ''' <summary>
    ''' Returns True when quality_inspection_check returns at least one row; column values are never
    ''' read. The flag starts at -1, so an exception before HasRows returns False.
    ''' </summary>
    Public Function QualityInspectionCheck(ByVal Client As String, ByVal Item As String, ByVal Connect As String) As Boolean

        Dim conn As OdbcConnection = OpenConnection(Connect)
        Dim flag As Integer = -1

        Try
            Dim param(1) As sp_Parms
            param(0) = New sp_Parms(Client, 50)
            param(1) = New sp_Parms(Item, 50)

            Dim rst As OdbcDataReader = DBQuery(conn, "quality_inspection_check ", param, CommandType.StoredProcedure)
            If rst IsNot Nothing Then
                If rst.HasRows Then
                    flag = 0
                End If
                rst.Close()
            End If

        Catch ex As Exception
        Finally
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
            End If

        End Try

        ' flag is 0 only when HasRows was True, so this equals "rows were returned".
        Return flag = 0

    End Function

    ''' <summary>
    ''' True when get_matching_product returns any row for the client and item; the row contents are
    ''' not examined.
    ''' </summary>
    Public Function Check_Valid_Item(ByVal Client As String, ByVal Item As String, ByVal Connect As String) As Boolean

        Dim conn As OdbcConnection = OpenConnection(Connect)
        Dim flag As Integer = -1

        Try
            Dim param(1) As sp_Parms
            param(0) = New sp_Parms(Client, 50)
            param(1) = New sp_Parms(Item, 50)

            Dim rst As OdbcDataReader = DBQuery(conn, "get_matching_product ", param, CommandType.StoredProcedure)
            If rst IsNot Nothing Then
                If rst.HasRows Then
                    flag = 0
                End If
                rst.Close()
            End If

        Catch ex As Exception
        Finally
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
            End If

        End Try

        Return flag = 0

    End Function

    ''' <summary>
    ''' True when check_stock_owner returns any row for client, customer and item; a failed call
    ''' returns False.
    ''' </summary>
    Public Function Check_Stock_Owner(ByVal Client As String, ByVal Customer As String, ByVal Item As String, ByVal Connect As String) As Boolean

        Dim conn As OdbcConnection = OpenConnection(Connect)
        Dim flag As Integer = -1

        Try
            Dim param(2) As sp_Parms
            param(0) = New sp_Parms(Client, 50)
            param(1) = New sp_Parms(Customer, 50)
            param(2) = New sp_Parms(Item, 50)

            Dim rst As OdbcDataReader = DBQuery(conn, "check_stock_owner ", param, CommandType.StoredProcedure)
            If rst IsNot Nothing Then
                If rst.HasRows Then
                    flag = 0
                End If
                rst.Close()
            End If

        Catch ex As Exception
        Finally
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
            End If

        End Try

        Return flag = 0

    End Function

    ''' <summary>
    ''' Returns the alert and preview flags of get_short_alert joined into one string, alert first.
    ''' Both default to "N", so no data gives "NN", and alert "Y" with preview "N" gives "YN".
    ''' Callers split the result by position.
    ''' </summary>
    Public Function Shorted_Alert(ByVal Client As String, ByVal Order As String, ByVal Report As String, ByVal Connect As String) As String

        Dim conn As OdbcConnection = OpenConnection(Connect)
        Dim rst As OdbcDataReader
        Dim preview As String = "N"
        Dim alert As String = "N"

        Try
            Dim param(2) As sp_Parms
            param(0) = New sp_Parms(Client, 50)
            param(1) = New sp_Parms(Order, 50)
            param(2) = New sp_Parms(Report, 50)

            rst = DBQuery(conn, "get_short_alert ", param, CommandType.StoredProcedure)
            If rst IsNot Nothing Then
                ' Read is not tested. If there is no row, the first column access throws before
                ' either variable is assigned, so "NN" is returned.
                rst.Read()
                alert = FieldToString(rst("alert"))
                preview = FieldToString(rst("preview"))
                rst.Close()
            End If

        Catch ex As Exception
        Finally
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
            End If

        End Try

        ' Concatenation relies on each flag being one character for callers to split it by
        ' position.
        Return alert & preview

    End Function

    ''' <summary>
    ''' Uses the same get_product_owner procedure as Load_Owner but reads the "Customer" column
    ''' instead of "maker". The list box is passed ByVal, which still changes the caller's control
    ''' because it is a reference type.
    ''' </summary>
    Public Sub Load_Product_Owner(ByVal lstBox As ListBox, ByVal Client As String, ByVal Item As String, ByVal Connect As String)

        Dim conn As OdbcConnection = OpenConnection(Connect)
        lstBox.Items.Clear()

        Try
            Dim param(1) As sp_Parms
            param(0) = New sp_Parms(Client, 50)
            param(1) = New sp_Parms(Item, 50)

            Dim rst As OdbcDataReader = DBQuery(conn, "get_product_owner ", param, CommandType.StoredProcedure)
            If rst IsNot Nothing Then
                Do While rst.Read
                    ' One entry per returned row, in reader order, with no removal of duplicates.
                    lstBox.Items.Add(FieldToString(rst("Customer")))
                Loop
                rst.Close()
            End If

        Catch ex As Exception
        Finally
            lstBox.Visible = True
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Looks up the first "order_no" for a document reference through get_docref_po; "" when no
    ''' order matches or the call fails.
    ''' </summary>
    Public Function Get_PO_By_DocRef(ByVal Client As String, ByVal Ref As String, ByVal Connect As String) As String

        Dim conn As OdbcConnection = OpenConnection(Connect)
        Dim rst As OdbcDataReader
        Dim sCode As String = ""

        Try
            Dim param(1) As sp_Parms
            param(0) = New sp_Parms(Client, 50)
            param(1) = New sp_Parms(Ref, 50)

            rst = DBQuery(conn, "get_docref_po ", param, CommandType.StoredProcedure)
            If rst IsNot Nothing Then
                If rst.HasRows Then
                    rst.Read()
                    sCode = FieldToString(rst("order_no"))
                End If
                rst.Close()
            End If

        Catch ex As Exception
        Finally
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
            End If

        End Try

        Return sCode

    End Function

End Module
