Imports System
Imports System.Data.Odbc
Imports System.Web
Imports System.Web.UI.WebControls

''' <summary>
''' Screen for one client's item: its stock by grade on the first tab, or its sales orders in a date
''' range on the second. Handlers read UserAccount and Connect, so Page_Load must set them on every
''' request.
''' </summary>
Public Class Item_Query
    Inherits System.Web.UI.Page
    Dim UserAccount As UserProfile.Login
    Dim Connect As String

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents bxData As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents bxHeader As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblDoc As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lnImage1 As System.Web.UI.WebControls.LinkButton

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub btnReturn_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReturn.ServerClick

        'Redirect the user to the Home page.
        Server.Transfer(HomePage)
    End Sub

    Private Sub btnClear_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnclear.ServerClick

        'Clear all the data entry fields.
        Clear_Screen()

    End Sub

    Private Sub btnFind_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.ServerClick

        'Is a item selected?
        If txtItem.Text.Length > 0 Then

            'Retrieve the inquiry results based on the selected report option.
            Read_Records(Tabs.ActiveTab.HeaderText.ToLower)

        End If

    End Sub

    Private Sub Print_Query_Report()
        Dim sTitle, sOption As String
        Dim arrParms(), arrSub() As Object
        Dim sFrom, sThru As Date

        sTitle = ""
        sOption = Tabs.ActiveTab.HeaderText.ToLower

        Select Case sOption
            Case "stock status"
                arrParms = New Object() {txtClient.Text, txtItem.Text, ""}

            Case "sales orders"

                ' For a Date, Nothing is Date.MinValue. A blank or unparsable box leaves that
                ' value in the parameters.
                sFrom = Nothing
                sThru = Nothing

                If txtStart4.Value.Length > 0 AndAlso IsDate(txtStart4.Value) Then
                    sFrom = (Convert_To_US_Date(txtStart4.Value))
                End If

                If txtEnd4.Value.Length > 0 AndAlso IsDate(txtEnd4.Value) Then
                    sThru = Convert_To_US_Date(txtEnd4.Value)
                End If

                arrSub = New Object() {txtClient.Text, txtItem.Text, sFrom, sThru, "ALL"}
            Case Else
                Msgbox(Me, btnReturn, "Report template not configured. Report option aborted.")
                Exit Sub
        End Select

    End Sub

    ''' <summary>
    ''' This clears in two steps. With an item chosen, only the item, the results and the dates are
    ''' reset, and the client and item lists stay. A second press, with no item chosen, also clears
    ''' the client and empties both item lists.
    ''' </summary>
    Private Sub Clear_Screen()

        'Clear the searh criteria if no item is selected.
        If txtItem.Text = "" Then

            txtClient.Text = ""
            lblClient.Value = ""
            txtItem.Items.Clear()
            txtItemDes.Items.Clear()
        End If

        txtItem.Text = ""
        txtItemDes.Text = ""
        calDate.Visible = False

        'Clear any existing resultset.
        grdData.DataSource = Nothing
        grdData.SelectedIndex = -1
        grdData.DataBind()

        grdData4.DataSource = Nothing
        grdData4.SelectedIndex = -1
        grdData4.DataBind()

        txtStart4.Value = Today.ToString(gDate_Format)
        txtEnd4.Value = Today.ToString(gDate_Format)

        'Set the first tab.
        Tabs.ActiveTabIndex = 0
        bxHelp.Visible = False

    End Sub

    Private Sub SetScreenAccess()

        ' Find is enabled only when the privilege string holds a capital "S". The match is
        ' case-sensitive: "RS" enables it, "rs" does not.
        btnFind.Disabled = UserAccount.User.UserPrivilege.IndexOf("S") < 0

    End Sub

    Private Sub txtclient_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClient.SelectedIndexChanged
        'Use the code behind to populate the group of items for the selected client.

        'Read the client name from the database.
        lblClient.Value = Read_Client_Attribute("client_name", txtClient.Text, Connect)


        ' Both lists are filled with the same client, code, filter and user, and differ only in
        ' the column shown. So position N in one list is the same item as position N in the other,
        ' and the sync handlers depend on that.
        Help_Item(txtItem, txtClient.Text, "M2", Wildcard(txtItem.Text), "ACTIVE", _
                UserAccount.User.UserID, "item_no", Connect)

        Help_Item(txtItemDes, txtClient.Text, "M2", Wildcard(txtItem.Text), "ACTIVE", _
                UserAccount.User.UserID, "description", Connect)

    End Sub

    Private Sub txtitem_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtItem.SelectedIndexChanged

        'Synchronize the list of items and their descriptions.
        txtItemDes.SelectedIndex = txtItem.SelectedIndex
        ' Picking an item reruns the search for the active tab immediately.
        btnFind_ServerClick(sender, e)

    End Sub

    Private Sub txtitemdes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtItemDes.SelectedIndexChanged

        'Synchronize the list of items and their descriptions.
        txtItem.SelectedIndex = txtItemDes.SelectedIndex
        btnFind_ServerClick(sender, e)

    End Sub

    Private Sub btnStart4_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStart4.ServerClick

        'Display the calendar at the location of the cursor.
        Session("Selection") = "Start Date selection"

        ' The box is placed at a fixed spot on the page, not at the click.
        bxHelp.Style("left") = "2.5%"
        bxHelp.Style("top") = "15%"

        ' Opens on the current month with no day selected, so an earlier pick does not carry over
        ' to the other date box.
        calDate.VisibleDate = Date.Today
        calDate.SelectedDates.Clear()
        calDate.Visible = True

        bxHelp.Visible = True
    End Sub

    Private Sub btnEnd4_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEnd4.ServerClick

        'Display the calendar at the location of the cursor.
        Session("Selection") = "End Date selection"

        bxHelp.Style("left") = "2.5%"
        bxHelp.Style("top") = "15%"
        bxHelp.Visible = True

        calDate.VisibleDate = Date.Today
        calDate.SelectedDates.Clear()
        calDate.Visible = True

    End Sub

    ''' <summary>
    ''' The calendar is hidden before the call because btnhlpSelect uses SelectedDate only when the
    ''' calendar is not visible. Otherwise it uses today's date.
    ''' </summary>
    Protected Sub Caldate_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles calDate.SelectionChanged

        bxHelp.Visible = False
        calDate.Visible = False

        ' The sender is ignored by btnhlpSelect; only the session key drives it.
        btnhlpSelect_ServerClick("Select", e)

    End Sub

    Private Sub Tabs_ActiveTabChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tabs.ActiveTabChanged
        ' Switching tabs reruns the search, so the visible grid always matches the chosen item.
        btnFind_ServerClick(sender, e)
    End Sub

    ''' <summary>
    ''' Sales-order rows are centred, while stock rows keep the default alignment.
    ''' </summary>
    Private Sub grdData4_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdData4.ItemCreated

        e.Item.HorizontalAlign = System.Web.UI.WebControls.HorizontalAlign.Center

    End Sub

    Private Sub grdData_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdData.ItemCreated

        e.Item.HorizontalAlign = HorizontalAlign.NotSet

    End Sub

    Private Sub grdData_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdData.PageIndexChanged
        Dim pIndex As Integer

        pIndex = e.NewPageIndex

    End Sub

    Private Sub grdData_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdData.ItemDataBound

        Select Case e.Item.ItemType
            Case ListItemType.Footer, ListItemType.Header, ListItemType.Pager
                Exit Sub
            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' This acts only while Session("Selection") exists. It then always removes the key and closes
    ''' the box, even when no case matched. With no key, the box is left as it is.
    ''' </summary>
    Private Sub btnhlpSelect_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnhlpSelect.ServerClick
        Dim sText As String

        sText = ""

        'Is there a valid selection?
        If Not Session("Selection") Is Nothing Then

            'Extract the requesting entry field.
            sText = CStr(Session("Selection")).ToLower.Replace("selection", "").Trim

            'Load the appropriate data screen entry field based on the request.
            Select Case sText

                Case "client"
                    'Read the client name from the database.
                    lblClient.Value = Read_Client_Attribute("client_name", txtClient.Text, Connect)

                Case "item"
                    'Read the item  description from the database.
                    txtItemDes.Text = Get_ItemAttribute(txtClient.Text, txtItem.Text, "description", Connect)

                Case "itemdes"
                    txtItem.Text = Get_ItemCode(txtClient.Text, txtItemDes.Text, "item_no", Connect)


                Case "start date"
                    ' Dates are written back only on the sales-order tab (index 1). On any other
                    ' tab the pick is dropped, but the key is still cleared.
                    Select Case Tabs.ActiveTabIndex
                        Case 1
                            ' If the calendar is still visible, Select was pressed without
                            ' clicking a day, so today's date is used.
                            If calDate.Visible = False Then
                                txtStart4.Value = calDate.SelectedDate.ToString(gDate_Format)
                            Else
                                txtStart4.Value = calDate.TodaysDate.ToString(gDate_Format)
                            End If
                    End Select

                Case "end date"
                    Select Case Tabs.ActiveTabIndex
                        Case 1
                            If calDate.Visible = False Then
                                txtEnd4.Value = calDate.SelectedDate.ToString(gDate_Format)
                            Else
                                txtEnd4.Value = calDate.TodaysDate.ToString(gDate_Format)
                            End If
                    End Select

            End Select

            'Remove the selection state.
            Session.Remove("Selection")

            'Close the help screen.
            bxHelp.Visible = False

        End If

    End Sub

    Private Sub btnhlpCancel_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnhlpCancel.ServerClick

        'Cancel the requested operation.
        bxHelp.Visible = False

    End Sub

    ''' <summary>
    ''' Returns True only when an item is chosen; otherwise it returns False and touches nothing.
    ''' Any tab header other than "stock status" falls through to the sales-order query and selects
    ''' tab 1.
    ''' </summary>
    Private Function Read_Records(ByVal sOption As String, Optional ByVal iPage As Integer = 0) As Boolean

        If txtItem.Text.Length > 0 Then

            Select Case sOption.ToLower

                Case "stock status"
                    'Retrieve the stock status of the requested item.
                    Read_Inventory(iPage)
                    ' The tab is set after the read so that the tab shown matches the grid just
                    ' filled.
                    Tabs.ActiveTabIndex = 0
                Case "sales orders"
                    'Retrieve the sales history of the requested item.
                    Read_SalesOrders(iPage)
                    Tabs.ActiveTabIndex = 1

                Case Else
                    'Retrieve the sales history of the requested item.
                    Read_SalesOrders(iPage)
                    Tabs.ActiveTabIndex = 1

            End Select

            Return True

        End If

    End Function

    Private Function Serial_Option() As String
        Dim sOption As String

        'Extract the selected sub-option for the serial number history inquiry.
        sOption = calDate.ToolTip.ToLower.Trim
        Serial_Option = ""

        Select Case sOption

            Case "all"
                'Do nothing.
            Case "pallet", "serial", "stock"
                'Do nothing.
            Case "salesorder"

                calDate.Visible = False
                Serial_Option = "Sales Order Selection"

            Case "receipt"

                calDate.Visible = False
                Serial_Option = "Receipt Selection"

            Case "location"

                calDate.Visible = False
                Serial_Option = "Location Selection"

            Case "delivered"

                calDate.Visible = True
                Serial_Option = "Delivery Date Selection"
        End Select


    End Function


    Private Sub Read_SalesOrders(Optional ByVal iPage As Integer = 0)
        Dim cnDB As OdbcConnection
        Dim rsTemp As OdbcDataReader
        Dim arrParms() As sp_Parms
        Dim rsHelp As DataTable
        Dim recHelp As DataRow
        Dim sStartDate, sEndDate, sMessage As String
        Dim arrHeader() As String = {"Sales Order", "Customer", "Status"}

        'Open the database.
        cnDB = OpenConnection(Connect)

        'Create the resultset table.
        rsHelp = Create_HelpTable(arrHeader)

        ' A date that does not follow gDate_Format fails here and is reported below.
        Try

            'Convert the dates from the US date format to the ISO format.
            sStartDate = Convert_To_ISO_Date(txtStart4.Value)
            sEndDate = Convert_To_ISO_Date(txtEnd4.Value)

            ' The message is built before the time is appended, so it shows the dates as the user
            ' entered them.
            sMessage = "No record matching search criteria found for " & vbCrLf & _
                        "   1. Item       : " & txtItem.Text & vbCrLf & _
                        "   2. Start Date : " & sStartDate & vbCrLf _
                        & "   3. End Date   : " & sEndDate & vbCrLf & vbCrLf & _
                        "Try again with a different date range."

            ' This widens the end date to its last second, so orders on the end day itself are
            ' included: D becomes "D 23:59:59". An empty end date is passed as empty.
            If sEndDate.Length > 0 Then sEndDate &= " 23:59:59"

            arrParms = New sp_Parms() {New sp_Parms(txtClient.Text, 30), New sp_Parms(txtItem.Text, 30), _
                                       New sp_Parms(sStartDate, 30), New sp_Parms(sEndDate, 30), New sp_Parms("", 30)}

            'Clear any existing resultset.
            grdData4.DataSource = Nothing
            grdData4.SelectedIndex = -1
            grdData4.DataBind()

            'Retrieve the sales orders of the requested item within the date range.
            rsTemp = DBQuery(cnDB, "rpt_item_salesorder ", arrParms, CommandType.StoredProcedure)

            'Does a resultset exists?
            If Not rsTemp Is Nothing Then

                ' Only this query warns the user about an empty result; the stock query shows an
                ' empty grid silently.
                If rsTemp.HasRows Then
                    While rsTemp.Read()

                        'Initialize the rowset.
                        recHelp = rsHelp.NewRow()

                        recHelp(0) = FieldToString(rsTemp.Item("order_no"))

                        recHelp(1) = FieldToString(rsTemp.Item("customer"))

                        recHelp(2) = FieldToString(rsTemp.Item("status"))

                        rsHelp.Rows.Add(recHelp)

                    End While
                Else
                    'No data set exists. Inform the user.
                    Msgbox(Me, Nothing, sMessage)
                End If

                'Close the resultset.
                rsTemp.Close()

            End If

        Catch err As Exception

            'Error encountered during data retrieval. Inform the user.
            Msgbox(Me, Nothing, err.Message)
        Finally
            ' The connection is closed here whether or not the query threw.
            If Not cnDB Is Nothing Then
                cnDB.Close()
                cnDB.Dispose()
            End If
        End Try

        'Update the sales orders info grid.
        grdData4.DataSource = rsHelp
        ' Callers shown here pass no page, so this is always the first page.
        grdData4.CurrentPageIndex = iPage
        grdData4.DataBind()

    End Sub

    Private Sub Read_Inventory(Optional ByVal iPage As Integer = 0)
        Dim cnDB As OdbcConnection
        Dim rsTemp As OdbcDataReader
        Dim arrParms() As sp_Parms
        Dim rsHelp As DataTable
        Dim recHelp As DataRow
        Dim arrHeader() As String = {"Stock Description", "Qty"}

        'Open the database.
        cnDB = OpenConnection(Connect)

        'Create the resultset table.
        rsHelp = Create_HelpTable(arrHeader)

        arrParms = New sp_Parms() {New sp_Parms(txtClient.Text, 30), _
                                   New sp_Parms(txtItem.Text, 30)}

        'Clear any existing resultset.
        grdData.DataSource = Nothing
        grdData.SelectedIndex = -1
        grdData.DataBind()

        Try

            'Retrieve the stock levels requested in all warehouses matching the search criterias.
            rsTemp = DBQuery(cnDB, "ITEM_GRADE_STOCK_GET ", arrParms, CommandType.StoredProcedure)

            'Does a resultset exists?
            If Not rsTemp Is Nothing Then

                If rsTemp.HasRows Then
                    While rsTemp.Read()

                        'Initialize the rowset.
                        recHelp = rsHelp.NewRow()

                        recHelp(0) = FieldToString(rsTemp.Item("stock_description"))

                        recHelp(1) = FieldToNumber(rsTemp.Item("qty"))

                        rsHelp.Rows.Add(recHelp)

                    End While
                End If

                'Close the resultset.
                rsTemp.Close()

            End If

        Catch err As Exception

            'Error encountered during data retrieval. Do nothing.
        Finally
            If Not cnDB Is Nothing Then
                cnDB.Close()
                cnDB.Dispose()
            End If
        End Try

        'Update stock per warehouse info grid.
        grdData.DataSource = rsHelp
        grdData.CurrentPageIndex = iPage
        grdData.DataBind()
        grdData.Visible = True

    End Sub

    Private Sub Read_Inventory2(Optional ByVal iPage As Integer = 0)
        Dim cnDB As OdbcConnection
        Dim rsTemp As OdbcDataReader
        Dim arrParms() As sp_Parms
        Dim rsHelp As DataTable
        Dim recHelp As DataRow
        ' The header order fixes the column indexes used below; recHelp(n) must stay in step with
        ' it.
        Dim arrHeader() As String = {"Item No", "UOM", "On Hand", "Available", "Free", "Receiving", _
                                    "Customer Order", "Picking", "Pending Despatch", "Reserved", "On Order"}

        'Open the database.
        cnDB = OpenConnection(Connect)

        'Create the resultset table.
        rsHelp = Create_HelpTable(arrHeader)

        arrParms = New sp_Parms() {New sp_Parms(txtClient.Text, 30), _
                                   New sp_Parms(txtItem.Text, 30)}

        'Clear any existing resultset.
        grdData.DataSource = Nothing
        grdData.SelectedIndex = -1
        grdData.DataBind()

        Try

            'Retrieve the stock levels requested in all warehouses matching the search criterias.
            rsTemp = DBQuery(cnDB, "compute_item_stock2 ", arrParms, CommandType.StoredProcedure)


            'Does a resultset exists?
            If Not rsTemp Is Nothing Then

                If rsTemp.HasRows Then
                    While rsTemp.Read()

                        'Initialize the rowset.
                        recHelp = rsHelp.NewRow()

                        recHelp(0) = FieldToString(rsTemp.Item("item_no"))

                        recHelp(1) = FieldToString(rsTemp.Item("uom"))

                        recHelp(2) = FieldToNumber(rsTemp.Item("qoh"))

                        recHelp(3) = FieldToNumber(rsTemp.Item("qty_avail"))

                        recHelp(4) = FieldToNumber(rsTemp.Item("qty_free"))

                        recHelp(5) = FieldToNumber(rsTemp.Item("qty_rcvg"))

                        recHelp(6) = FieldToNumber(rsTemp.Item("qty_sales"))

                        recHelp(7) = FieldToNumber(rsTemp.Item("qty_picking"))

                        recHelp(8) = FieldToNumber(rsTemp.Item("qty_picked"))

                        recHelp(9) = FieldToNumber(rsTemp.Item("qty_reserved"))

                        recHelp(10) = FieldToNumber(rsTemp.Item("qoo"))

                        rsHelp.Rows.Add(recHelp)

                    End While
                End If

                'Close the resultset.
                rsTemp.Close()

            End If

        Catch err As Exception

            'Error encountered during data retrieval. Do nothing.
        Finally
            If Not cnDB Is Nothing Then
                cnDB.Close()
                cnDB.Dispose()
            End If
        End Try

        'Update stock per warehouse info grid.
        grdData.DataSource = rsHelp
        grdData.CurrentPageIndex = iPage
        grdData.DataBind()

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' This runs before the postback exit because fields are not kept between requests, and
        ' every later handler needs UserAccount and Connect. It requires a "User Account" session
        ' entry.
        UserAccount = Session("User Account")

        Connect = UserAccount.ConnectionString

        ' These are set on every request so the shown format always follows gDate_Format.
        lblStartDateFormat.Text = "( " & gDate_Format & " )"
        lblEndDateFormat.Text = "( " & gDate_Format & " )"

        ' Rights are checked on every request, postbacks included. Server.Transfer ends the
        ' current page, so no handler runs for a refused user.
        If UserAccount.User.AccessGranted = False Then
            Server.Transfer(HomePage)
        End If

        'Stop any processing if the screen postback has occurred.
        If IsPostBack Then Exit Sub

        ' No caching, so going back to the screen reloads it from the server.
        Response.Cache.SetCacheability(HttpCacheability.NoCache)
        Response.Cache.SetExpires(Now)

        'Initialize the screen content both on initial entry and on a reset request.
        Clear_Screen()

        'Set screen options based on the group access setup in the database.
        SetScreenAccess()

        Dim cnDB As OdbcConnection
        Dim rsTemp As OdbcDataReader
        Dim sFldName As String
        Dim arrParms() As sp_Parms
        'Open the WMS database.
        cnDB = OpenConnection(Connect)
        '-- Client dropdown box
        sFldName = "client"

        txtClient.Items.Clear()
        ' The blank first entry lets the client list start with nothing chosen; it is selected
        ' again after loading.
        txtClient.Items.Add("")

        Try

            'Retrieve the client profile.
            arrParms = New sp_Parms() {New sp_Parms(UserAccount.User.UserID, 50)}

            rsTemp = DBQuery(cnDB, "get_user_client ", arrParms, CommandType.StoredProcedure)

            'Does the client exists?
            If Not rsTemp Is Nothing Then

                ' One entry is added per client linked to the signed-in user, in the order
                ' returned.
                While rsTemp.Read()
                    'Load all clients existing in the profile table.
                    txtClient.Items.Add(FieldToString(rsTemp(sFldName)))
                End While

                'Close the resultsetd.
                rsTemp.Close()

                txtClient.SelectedValue = ""

            End If
        Catch err As Exception
        Finally
            If Not cnDB Is Nothing Then
                cnDB.Close()
                cnDB.Dispose()
            End If
        End Try

        ' This repeats part of Clear_Screen so the first tab and today's dates hold after the
        ' client list loads.
        bxHelp.Visible = False
        Tabs.ActiveTab = Panel1
        txtStart4.Value = Today.ToString(gDate_Format)
        txtEnd4.Value = Today.ToString(gDate_Format)

    End Sub

End Class
