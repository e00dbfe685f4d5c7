Imports Xunit

''' <summary>Item_Query.aspx over HTTP, signed on as TUSER, whose dates read yyyy-MM-dd.</summary>
Public Class ItemQueryTests
    Private ReadOnly User As New Browser
    ''' <summary>
    ''' Taken once per test in TUSER's date format, so it matches the text the page writes into the
    ''' date boxes.
    ''' </summary>
    Private ReadOnly Today As String = Date.Today.ToString("yyyy-MM-dd")

    Public Sub New()
        AddTestUser()
        ' TBOLT has grade A in A-01 (100) and A-03 (5) and grade B in A-02 (20), so the stock grid
        ' should sum grade A to 105. TSO1 is dated now and TSO2 forty days back, so only a range
        ' starting at least 40 days ago reaches both orders.
        Sql("DELETE FROM products WHERE client = 'TCL'; DELETE FROM stock WHERE client = 'TCL';" &
            "DELETE FROM sales_order_lines WHERE order_no LIKE 'TSO%'; DELETE FROM sales_orders WHERE client = 'TCL';" &
            "INSERT INTO products (client, item_no, description) VALUES ('TCL', 'TBOLT', 'Bolt'), ('TCL', 'TNUT', 'Nut');" &
            "INSERT INTO stock VALUES ('TCL', 'TBOLT', 'A', 'WH1', 'A-01', 100), ('TCL', 'TBOLT', 'B', 'WH1', 'A-02', 20)," &
            " ('TCL', 'TBOLT', 'A', 'WH1', 'A-03', 5), ('TCL', 'TNUT', 'A', 'WH1', 'A-04', 7);" &
            "INSERT INTO sales_orders VALUES ('TSO1', 'TCL', 'CUST1', NOW(), 'OPEN'), ('TSO2', 'TCL', 'CUST2', NOW() - INTERVAL 40 DAY, 'CLOSED');" &
            "INSERT INTO sales_order_lines VALUES ('TSO1', 'TBOLT', 5), ('TSO2', 'TBOLT', 3), ('TSO2', 'TNUT', 1);")
        ' Sign-on posts the Home page's form, so that page is loaded first. Item_Query is opened
        ' afterwards so that later postbacks start from its fields with the session cookie set.
        User.Open("Home.aspx")
        User.SignOn("secret")
        User.Open("Item_Query.aspx")
    End Sub

    ''' <summary>
    ''' Posts back with the changed control as __EVENTTARGET, as an auto-postback control would,
    ''' with its new value in the form. Fields in more are merged in; a key that repeats id makes
    ''' ToDictionary throw.
    ''' </summary>
    Private Function Choose(ByVal id As String, ByVal value As String, Optional ByVal more As Dictionary(Of String, String) = Nothing) As String
        Dim values As New Dictionary(Of String, String) From {{id, value}}
        If more IsNot Nothing Then values = values.Concat(more).ToDictionary(Function(v) v.Key, Function(v) v.Value)
        Return User.PostBack("Item_Query.aspx", id, values:=values)
    End Function

    <Fact>
    Public Sub OpenListsTheClientsWithTodaysDates()
        ' The client list starts with an empty entry, followed by the clients linked to TUSER
        ' through user_clients.
        Assert.Equal({"", "TCL"}, User.Options("txtClient"))
        Assert.Matches("<input [^>]*id=""btnFind""(?![^>]*disabled)", User.Page)
        ' Switches to the tab that holds txtStart4 and txtEnd4; both should default to today.
        User.PostBack("Item_Query.aspx", "Tabs", "1")
        Assert.Equal(Today, User.Value("txtStart4"))
        Assert.Equal(Today, User.Value("txtEnd4"))
    End Sub

    <Fact>
    Public Sub NotSignedOnLandsOnTheHomePage()
        ' A browser that has only seen Home.aspx and one with no cookie at all must both land on
        ' the Home page, shown by lblCompany, without the query form.
        For Each first In {"Home.aspx", ""}
            Dim stranger As New Browser
            If first <> "" Then stranger.Open(first)
            Assert.Contains("id=""lblCompany""", stranger.Open("Item_Query.aspx"))
            Assert.DoesNotContain("txtClient", stranger.Page)
        Next
        ' Keeps the page from before sign-out and puts it back, so the next post carries that
        ' page's fields on a session that is now signed out. The server must still show Home
        ' without the client's name.
        Dim signedOut As String = User.Page
        User.Open("Home.aspx")
        User.PostBack("Home.aspx", "btnSignOut")
        User.Page = signedOut
        Assert.Contains("id=""lblCompany""", Choose("txtClient", "TCL"))
        Assert.DoesNotContain("Test Client Ltd", User.Page)
    End Sub

    <Fact>
    Public Sub ChoosingAClientFillsItsNameAndItemLists()
        Choose("txtClient", "TCL")
        Assert.Equal("Test Client Ltd", User.Value("lblClient"))
        ' Codes and descriptions are parallel lists in the same order, each with a leading empty
        ' entry.
        Assert.Equal({"", "TBOLT", "TNUT"}, User.Options("txtItem"))
        Assert.Equal({"", "Bolt", "Nut"}, User.Options("txtItemDes"))
    End Sub

    <Fact>
    Public Sub ChoosingAnItemOrDescriptionShowsStockByGrade()
        Choose("txtClient", "TCL")
        ' Picking in either list selects the matching entry in the other and fills grdData.
        ' TBOLT's grade A is 100 plus 5 from two locations, listed apart from grade B's 20.
        Choose("txtItem", "TNUT")
        Assert.Equal("Nut", User.Selected("txtItemDes"))
        Assert.Equal({"Stock Description|Qty", "A|7"}, User.Rows("grdData"))
        Choose("txtItemDes", "Bolt")
        Assert.Equal("TBOLT", User.Selected("txtItem"))
        Assert.Equal({"Stock Description|Qty", "A|105", "B|20"}, User.Rows("grdData"))
    End Sub

    <Fact>
    Public Sub SalesOrdersTabFindsOrdersInTheRange()
        Choose("txtClient", "TCL")
        Choose("txtItem", "TBOLT")
        User.PostBack("Item_Query.aspx", "Tabs", "1")
        ' With the default range of today only, just TSO1, dated now, appears; Rows returns the
        ' header row first.
        Assert.Equal({"Sales Order|Customer|Status", "TSO1|CUST1|OPEN"}, User.Rows("grdData4"))
        ' Moving the start back 41 days takes in TSO2, dated 40 days back; the older order is
        ' expected first.
        Choose("txtStart4", Date.Today.AddDays(-41).ToString("yyyy-MM-dd"))
        User.PostBack("Item_Query.aspx", "btnFind")
        Assert.Equal({"Sales Order|Customer|Status", "TSO2|CUST2|CLOSED", "TSO1|CUST1|OPEN"}, User.Rows("grdData4"))
    End Sub

    <Fact>
    Public Sub NoOrdersInTheRangeGivesTheAlert()
        Choose("txtClient", "TCL")
        Choose("txtItem", "TBOLT")
        User.PostBack("Item_Query.aspx", "Tabs", "1")
        ' A range with no orders leaves only the header and exactly one alert, which repeats the
        ' start date with month and day written without leading zeros.
        User.PostBack("Item_Query.aspx", "btnFind", values:=New Dictionary(Of String, String) From {{"txtStart4", "2001-01-01"}, {"txtEnd4", "2001-01-31"}})
        Assert.Equal({"Sales Order|Customer|Status"}, User.Rows("grdData4"))
        Assert.StartsWith("No record matching search criteria found for", User.Alerts().Single())
        Assert.Contains("2. Start Date : 2001-1-1", User.Alerts().Single())
        ' A start date that does not read as yyyy-MM-dd still gives one alert, but not the
        ' no-record one.
        User.PostBack("Item_Query.aspx", "btnFind", values:=New Dictionary(Of String, String) From {{"txtStart4", "2001-01"}})
        Assert.Equal({"Sales Order|Customer|Status"}, User.Rows("grdData4"))
        Assert.DoesNotContain("No record", User.Alerts().Single())
    End Sub

    <Fact>
    Public Sub CalendarFillsTheDatePickedAndCancelCloses()
        User.PostBack("Item_Query.aspx", "Tabs", "1")
        ' The calendar's postback argument is the day count since 1 January 2000. For 1 March 2024
        ' that is 8766 days to the end of 2023 plus 60, giving 8826.
        Assert.Contains("id=""calDate""", User.PostBack("Item_Query.aspx", "btnStart4"))
        Dim firstOfMonth As New Date(Date.Today.Year, Date.Today.Month, 1)
        User.PostBack("Item_Query.aspx", "calDate", (firstOfMonth - New Date(2000, 1, 1)).Days.ToString())
        Assert.DoesNotContain("id=""calDate""", User.Page)
        Assert.Equal(firstOfMonth.ToString("yyyy-MM-dd"), User.Value("txtStart4"))
        Assert.Contains("id=""calDate""", User.PostBack("Item_Query.aspx", "btnEnd4"))
        ' Cancel must close bxHelp without picking a date, so txtEnd4 keeps today.
        Assert.DoesNotContain("id=""bxHelp""", User.PostBack("Item_Query.aspx", "btnhlpCancel"))
        Assert.Equal(Today, User.Value("txtEnd4"))
    End Sub

    <Fact>
    Public Sub ClearTakesTwoStepsAndReturnGoesHome()
        Choose("txtClient", "TCL")
        Choose("txtItem", "TBOLT")
        ' The first clear keeps the client and its item list but drops the chosen item and empties
        ' the stock grid. The second clear also drops the client, its name and its items.
        User.PostBack("Item_Query.aspx", "btnclear")
        Assert.Equal("TCL", User.Selected("txtClient"))
        Assert.Equal("", User.Selected("txtItem"))
        Assert.Equal({"", "TBOLT", "TNUT"}, User.Options("txtItem"))
        Assert.Empty(User.Rows("grdData"))
        User.PostBack("Item_Query.aspx", "btnclear")
        Assert.Equal("", User.Selected("txtClient"))
        Assert.Empty(User.Options("txtItem"))
        Assert.Equal("", User.Value("lblClient"))
        ' Return leads back to the Home page.
        Assert.Contains("id=""lblCompany""", User.PostBack("Item_Query.aspx", "btnReturn"))
    End Sub
End Class
