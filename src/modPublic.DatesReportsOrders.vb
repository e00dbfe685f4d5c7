' Shared helpers that call database stored procedures for item attributes, ownership checks, print
' queueing, system settings, report templates and order checks, plus date and number formatting.
' Each database helper opens its own ODBC connection through OpenConnection, packs its arguments
' into sp_Parms of width 50, and runs DBQuery as a stored procedure. It then reads the result
' columns it needs and closes and disposes the connection in Finally. Most of these helpers turn a
' Nothing reader, an empty result or a caught exception into a default result, while
' Check_Valid_Attribute and Check_OrderGrade rethrow. The date and number helpers read the
' module-level gDate_Format, gDigitGrouping and gDecimalSymbol settings, so their results change
' with those values.
Imports System.Data.Odbc

Partial Module modPublic

    ' DIGIT GROUPING CHARACTER FOR THIS SYSTEM.

    ' DECIMAL SYMBOL FOR THIS SYSTEM. THIS COULD BE EITHER A COMMA OR A PERIOD.
    ' DEFAULT IS PERIOD.

    ' DATE FORMAT.

    Sub Load_Parameter2(ByRef ctlBox As System.Web.UI.WebControls.ListBox, ByVal sRef As String, ByVal connect As String, ByVal sCLIENT As String, ByVal sItem As String)
        ' Fills the list box with values from the result column named by sRef, and sRef is also
        ' sent as the third procedure argument, so one caller value picks both the query input and
        ' the field read back.
        Dim cmdPrm(2) As sp_Parms
        Dim Connection As OdbcConnection = OpenConnection(connect)
        Dim dtrData As OdbcDataReader

        ' Items are cleared before querying, so after a failure the box is empty or holds only the
        ' rows read before the error.
        ctlBox.Items.Clear()

        Try

            cmdPrm(0) = New sp_Parms(sCLIENT, 50)
            cmdPrm(1) = New sp_Parms(sItem, 50)
            cmdPrm(2) = New sp_Parms(sRef, 50)

            dtrData = DBQuery(Connection, "web_get_item_attribute ", cmdPrm, CommandType.StoredProcedure)

            If dtrData IsNot Nothing Then
                While dtrData.Read
                    ' Rows whose value FieldToString turns into an empty string add nothing, while
                    ' repeated values are added each time they appear.
                    If FieldToString(dtrData(sRef)) <> "" Then
                        ctlBox.Items.Add(FieldToString(dtrData(sRef)))
                    End If
                End While
                dtrData.Close()
            End If

            Exit Sub

        Catch ex As Exception

            ' Any exception is swallowed, so the caller gets no signal and sees only what was
            ' added so far.
            Exit Sub
        Finally
            ' Finally runs on success and on failure, so the box is shown even when nothing was
            ' loaded.
            ctlBox.Visible = True

            If Connection IsNot Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the first row reports a sqlstatus equal to SQL_Success, and a Nothing
    ''' reader or an empty result gives False.
    ''' </summary>
    Function Check_Valid_Attribute(ByVal Attribute As String, ByVal sValue As String, ByVal Connect As String) As Boolean

        Dim cmdPrm(1) As sp_Parms
        Dim RetCode As Integer
        Dim SQLmsg As String
        Dim Connection As OdbcConnection = OpenConnection(Connect)

        ' Starting from SQL_Failure makes every path that reads no row end in False.
        RetCode = SQL_Failure

        SQLmsg = ""

        Dim dtrData As OdbcDataReader

        Try

            cmdPrm(0) = New sp_Parms(Attribute, 50)
            cmdPrm(1) = New sp_Parms(sValue, 50)

            dtrData = DBQuery(Connection, "check_valid_attribute ", cmdPrm, CommandType.StoredProcedure)

            If dtrData IsNot Nothing Then

                If dtrData.HasRows Then
                    dtrData.Read()
                    RetCode = FieldToInteger(dtrData("sqlstatus"))
                    SQLmsg = FieldToString(dtrData("sqlmsg"))
                End If

                dtrData.Close()
            End If


        Catch ex As Exception
            ' The rethrow keeps only the message, so the original exception type and stack trace
            ' do not reach the caller, though Finally still closes the connection first.
            Throw New Exception(ex.Message)
        Finally
            If Connection IsNot Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try

        If RetCode = SQL_Success Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' True only when the status returned for this client, item and owner equals SQL_Success.
    ''' </summary>
    Function Check_Product_Owner(ByVal Client As String, ByVal Item As String, ByVal Owner As String, ByVal Connect As String) As Boolean

        Dim cmdPrm(2) As sp_Parms
        Dim RetCode As Integer
        Dim SQLmsg As String
        Dim Connection As OdbcConnection = OpenConnection(Connect)

        RetCode = SQL_Failure

        SQLmsg = ""

        Dim dtrData As OdbcDataReader

        Try
            cmdPrm(0) = New sp_Parms(Client, 50)
            cmdPrm(1) = New sp_Parms(Item, 50)
            cmdPrm(2) = New sp_Parms(Owner, 50)

            dtrData = DBQuery(Connection, "check_valid_owner ", cmdPrm, CommandType.StoredProcedure)

            If dtrData IsNot Nothing Then

                ' Every row is read and each one overwrites RetCode, so when there are several
                ' rows only the last row's status counts.
                While dtrData.Read
                    RetCode = FieldToInteger(dtrData("sqlstatus"))
                    SQLmsg = FieldToString(dtrData("sqlmsg"))
                End While

                dtrData.Close()
            End If


        Catch ex As Exception

        Finally
            If Connection IsNot Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try

        ' Because exceptions are swallowed above, a failed query returns False, the same result as
        ' a refusal from the procedure.
        If RetCode = SQL_Success Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns sDate re-rendered in gDate_Format when IsDate accepts it under the current culture,
    ''' and otherwise an empty string; a Nothing argument fails on Length.
    ''' </summary>
    Public Function Check_Valid_Date(sDate As String) As String

        If sDate.Length > 0 Then
            If IsDate(sDate) Then
                ' Re-formatting puts every accepted spelling into the one layout that
                ' Convert_To_US_Date and Convert_To_ISO_Date slice by position.
                Return CDate(sDate).ToString(gDate_Format)
            End If
        End If

        Return ""

    End Function

    ' Converts a string to a date based on the system date routine.
    Public Function Convert_To_US_Date(ByVal sDate As String) As Date
        ' Takes day, month and year out of sDate at the character positions they hold in
        ' gDate_Format, rebuilds them in the order of the current culture's short date pattern,
        ' and converts that text to a Date.
        Dim nd As Integer
        Dim nm As Integer
        Dim ny As Integer
        Dim ct As String
        Dim dt1 As Date
        Dim d As Integer
        Dim M As Integer
        Dim y As Integer
        Dim Cd As Integer
        Dim Cm As Integer
        Dim Cy As Integer

        ' Empty input is replaced by today rendered in gDate_Format, so the position lookups below
        ' always have text to slice.
        If sDate = "" Then sDate = Today.ToString(gDate_Format)
        ' InStr is one-based: with gDate_Format "dd/MM/yyyy" this gives Cy = 7, Cm = 4 and Cd = 1,
        ' so the year is characters 7 to 10, the month 4 to 5 and the day 1 to 2.
        Cy = InStr(gDate_Format, "yyyy")
        If Cy = 0 Then

            ' "yyyy" is checked first because "yy" also matches inside it and would take only two
            ' digits.
            Cy = InStr(gDate_Format, "yy")
            If Cy = 0 Then
                y = System.DateTime.Now.Year() ' format is not given.. take the current year
            Else
                y = CInt(Mid(sDate, Cy, 2))
            End If
        Else
            y = CInt(Mid(sDate, Cy, 4))
        End If

        Cm = InStr(gDate_Format, "MM")
        If Cm = 0 Then
            m = System.DateTime.Now.Month() ' format is not given.. take the current month
        Else
            ' The slices rely on sDate matching gDate_Format character for character, with
            ' two-digit month and day fields, and a shifted or non-numeric slice makes CInt throw.
            m = CInt(Mid(sDate, Cm, 2))
        End If

        Cd = InStr(gDate_Format, "dd")
        If Cd = 0 Then
            d = System.DateTime.Now.Day() ' format is not given.. take the current day
        Else
            d = CInt(Mid(sDate, Cd, 2))
        End If

        ' Only the first d, M and y in the culture's short pattern are compared, which is enough
        ' to tell day-first, month-first and year-first orders apart.
        ct = My.Application.Culture.DateTimeFormat.ShortDatePattern
        nd = InStr(ct, "d")
        nm = InStr(ct, "M")
        ny = InStr(ct, "y")
        Dim sep As String
        sep = My.Application.Culture.DateTimeFormat.DateSeparator
        ' For example, a culture pattern of "dd/MM/yyyy" gives nd = 1, nm = 4 and ny = 7, which
        ' takes this branch and builds day, separator, month, separator, year.
        If nd < nm And nm < ny Then
            ' Assigning the joined string to a Date makes Visual Basic parse it with the current
            ' culture, which is why the parts are put in that culture's order.
            dt1 = d & sep & m & sep & y
            Convert_To_US_Date = dt1
        ElseIf nm < nd And nd < ny Then
            dt1 = m & sep & d & sep & y
            Convert_To_US_Date = dt1
        ElseIf ny < nm And nm < nd Then
            dt1 = y & sep & m & sep & d
            Convert_To_US_Date = dt1
        Else
            ' Any other ordering of the pattern falls back to month, day, year.
            dt1 = m & sep & d & sep & y
            Convert_To_US_Date = dt1
        End If
    End Function

    ' Converts a ISO date string.
    Public Function Convert_To_ISO_Date(ByVal sDate As String) As String
        ' Uses the same position-based extraction as Convert_To_US_Date, but joins the parts as
        ' year-month-day with hyphens and returns text rather than a Date.
        Dim d As Integer
        Dim m As Integer
        Dim y As Integer
        Dim Cd As Integer
        Dim Cm As Integer
        Dim Cy As Integer
        Dim sIso As String

        ' Empty input returns an empty string here, whereas Convert_To_US_Date substitutes today.
        If sDate = "" Then Convert_To_ISO_Date = "" : Exit Function
        Cy = InStr(gDate_Format, "yyyy")
        If Cy = 0 Then
            Cy = InStr(gDate_Format, "yy")
            If Cy = 0 Then
                y = DateTime.Now.Year ' format is not given.. take the current year
            Else
                y = CInt(Mid(sDate, Cy, 2))
            End If
        Else
            y = CInt(Mid(sDate, Cy, 4))
        End If

        Cm = InStr(gDate_Format, "MM")
        If Cm = 0 Then
            m = DateTime.Now.Month ' format is not given.. take the current month
        Else
            m = CInt(Mid(sDate, Cm, 2))
        End If

        Cd = InStr(gDate_Format, "dd")
        If Cd = 0 Then
            d = DateTime.Now.Day ' format is not given.. take the current day
        Else
            d = CInt(Mid(sDate, Cd, 2))
        End If

        ' The integers are joined without padding, so month 3 and day 5 come out as "3" and "5",
        ' not "03" and "05", and a two-digit year format also gives a two-digit year.
        sIso = y & "-" & m & "-" & d
        Convert_To_ISO_Date = sIso
    End Function

    ' PURPOSE: This function formats a value. If there is no format provided
    '  then it returns the number as is.
    Public Function Format2(ByRef InValue As Object, Optional ByRef InFormatType As String = "") As String

        ' Rewrites the number's text to use the system decimal symbol, then formats it, and by
        ' default keeps as many decimal places as the input had.
        Dim nm As Integer
        Dim CN As String

        ' Nothing yields an empty string rather than an error.
        If InValue Is Nothing Then Format2 = "" : Exit Function

        ' Non-string values are converted by implicit assignment to String, and only string input
        ' has gDigitGrouping characters removed.
        If VarType(InValue) <> vbString Then
            CN = InValue
        Else
            CN = InValue.ToString
            If gDigitGrouping <> "" Then
                CN = Replace(CN, gDigitGrouping, "")
            End If
        End If

        ' Periods become the system decimal symbol so that input written with a period still
        ' parses; for example, "1.5" becomes "1,5" when gDecimalSymbol is a comma.
        If gDecimalSymbol <> "." Then
            If InStr(CN, ".") > 0 Then CN = Replace(CN, ".", gDecimalSymbol)
        End If

        ' nm is the one-based position of the decimal symbol, or 0 when there is none.
        nm = InStr(CN, gDecimalSymbol)

        If nm = 0 Then
            ' With no decimal symbol the text goes through Format with an empty format string, and
            ' InFormatType is ignored.
            Format2 = Format(CN, "")
        Else
            ' The default pattern has one zero for each character after the symbol, so "12.345"
            ' gives nm 3 and length 6, producing "#0.000" and keeping three places. Because
            ' InFormatType is ByRef, a variable passed by the caller receives this built pattern.
            If InFormatType = "" Then InFormatType = "#0." & StrDup(Len(CN) - nm, "0")
            Format2 = Format(CDbl(CN), InFormatType)
        End If

    End Function

    ''' <summary>
    ''' This and the shorter overloads below pass their arguments through and fill each missing Parm
    ''' with "", ending in the twelve-argument version.
    ''' </summary>
    Function Print_Queue(ByVal RptType As String, ByVal Report As String, ByVal Connect As String) As Boolean
        Return Print_Queue(RptType, Report, Connect, "", "", "", "", "", "", "", "", "")
    End Function

    Function Print_Queue(ByVal RptType As String, ByVal Report As String, ByVal Connect As String, ByVal Parm1 As String) As Boolean
        Return Print_Queue(RptType, Report, Connect, Parm1, "", "", "", "", "", "", "", "")
    End Function

    Function Print_Queue(ByVal RptType As String, ByVal Report As String, ByVal Connect As String, ByVal Parm1 As String, ByVal Parm2 As String) As Boolean
        Return Print_Queue(RptType, Report, Connect, Parm1, Parm2, "", "", "", "", "", "", "")
    End Function

    Function Print_Queue(ByVal RptType As String, ByVal Report As String, ByVal Connect As String, ByVal Parm1 As String, ByVal Parm2 As String, ByVal Parm3 As String) As Boolean
        Return Print_Queue(RptType, Report, Connect, Parm1, Parm2, Parm3, "", "", "", "", "", "")
    End Function

    Function Print_Queue(ByVal RptType As String, ByVal Report As String, ByVal Connect As String, ByVal Parm1 As String, ByVal Parm2 As String, ByVal Parm3 As String, _
        ByVal Parm4 As String) As Boolean
        Return Print_Queue(RptType, Report, Connect, Parm1, Parm2, Parm3, Parm4, "", "", "", "", "")
    End Function

    Function Print_Queue(ByVal RptType As String, ByVal Report As String, ByVal Connect As String, ByVal Parm1 As String, ByVal Parm2 As String, ByVal Parm3 As String, _
        ByVal Parm4 As String, ByVal Parm5 As String) As Boolean
        Return Print_Queue(RptType, Report, Connect, Parm1, Parm2, Parm3, Parm4, Parm5, "", "", "", "")
    End Function

    Function Print_Queue(ByVal RptType As String, ByVal Report As String, ByVal Connect As String, ByVal Parm1 As String, ByVal Parm2 As String, ByVal Parm3 As String, _
        ByVal Parm4 As String, ByVal Parm5 As String, _
                           ByVal Parm6 As String) As Boolean
        Return Print_Queue(RptType, Report, Connect, Parm1, Parm2, Parm3, Parm4, Parm5, Parm6, "", "", "")
    End Function

    Function Print_Queue(ByVal RptType As String, ByVal Report As String, ByVal Connect As String, ByVal Parm1 As String, ByVal Parm2 As String, ByVal Parm3 As String, _
        ByVal Parm4 As String, ByVal Parm5 As String, _
                           ByVal Parm6 As String, ByVal Parm7 As String) As Boolean
        Return Print_Queue(RptType, Report, Connect, Parm1, Parm2, Parm3, Parm4, Parm5, Parm6, Parm7, "", "")
    End Function

    Function Print_Queue(ByVal RptType As String, ByVal Report As String, ByVal Connect As String, ByVal Parm1 As String, ByVal Parm2 As String, ByVal Parm3 As String, _
        ByVal Parm4 As String, ByVal Parm5 As String, _
                           ByVal Parm6 As String, ByVal Parm7 As String, _
                           ByVal Parm8 As String) As Boolean
        Return Print_Queue(RptType, Report, Connect, Parm1, Parm2, Parm3, Parm4, Parm5, Parm6, Parm7, Parm8, "")
    End Function

    ' =================================================================================
    '   Procedure : Print_Queue
    '   Returns   : True if there are no errors, and otherwise false.
    '   Date      : 08-Oct-2007  11:01
    ' =================================================================================
    Function Print_Queue(ByVal RptType As String, ByVal Report As String, ByVal Connect As String, ByVal Parm1 As String, ByVal Parm2 As String, ByVal Parm3 As String, _
        ByVal Parm4 As String, ByVal Parm5 As String, _
                           ByVal Parm6 As String, ByVal Parm7 As String, _
                           ByVal Parm8 As String, ByVal Parm9 As String) As Boolean
        ' There are eleven slots: RptType, Report and Parm1 to Parm9, sent in that order, each at
        ' width 50.
        Dim cmdPrm(10) As sp_Parms
        Dim RetCode As Boolean
        Dim Connection As OdbcConnection = OpenConnection(Connect)

        RetCode = False
        Dim dtrData As OdbcDataReader

        Try

            cmdPrm(0) = New sp_Parms(RptType, 50)
            cmdPrm(1) = New sp_Parms(Report, 50)
            cmdPrm(2) = New sp_Parms(Parm1, 50)
            cmdPrm(3) = New sp_Parms(Parm2, 50)
            cmdPrm(4) = New sp_Parms(Parm3, 50)
            cmdPrm(5) = New sp_Parms(Parm4, 50)
            cmdPrm(6) = New sp_Parms(Parm5, 50)
            cmdPrm(7) = New sp_Parms(Parm6, 50)
            cmdPrm(8) = New sp_Parms(Parm7, 50)
            cmdPrm(9) = New sp_Parms(Parm8, 50)
            cmdPrm(10) = New sp_Parms(Parm9, 50)

            dtrData = DBQuery(Connection, "add_to_print_queue ", cmdPrm, CommandType.StoredProcedure)

            If dtrData IsNot Nothing Then

                ' Only the first row is read, and RetCode becomes True only when its sqlstatus
                ' equals SQL_Success.
                dtrData.Read()

                RetCode = FieldToInteger(dtrData("sqlstatus")) = SQL_Success
                dtrData.Close()
            End If
        Catch ex As Exception

        Finally
            If Connection IsNot Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try

        ' A Nothing reader or a swallowed exception leaves RetCode False, so False covers both a
        ' refused request and a failed call.
        Return RetCode

    End Function

    ' =================================================================================
    '   Procedure : Get_SystemConfiguration
    '   Returns   : The value in the database table cpc_system based on the requested
    '                 code.
    '   Date      : 24-Jul-2006  10:23
    Function Get_SystemConfiguration(ByVal sCode As String, ByVal Connect As String, Optional ByVal vDefaultValue As Object = "") As String
        ' Looks up cfg_value for sCode and falls back to vDefaultValue.
        Dim cmdPrm(0) As sp_Parms
        Dim sValue As String
        Dim Connection As OdbcConnection = OpenConnection(Connect)

        ' The default is converted with CStr before the query runs, so a numeric default comes
        ' back in its string form.
        sValue = CStr(vDefaultValue)
        Dim dtrData As OdbcDataReader

        Try
            cmdPrm(0) = New sp_Parms(sCode, 50)

            dtrData = DBQuery(Connection, "get_system_config ", cmdPrm, CommandType.StoredProcedure)

            If dtrData IsNot Nothing Then

                ' No row, or any error, returns vDefaultValue.
                If dtrData.HasRows Then

                    dtrData.Read()
                    ' A found row whose cfg_value converts to an empty string returns that empty
                    ' string, not the default.
                    sValue = FieldToString(dtrData("cfg_value"))
                End If

                dtrData.Close()
            End If

        Catch ex As Exception

        Finally
            If Connection IsNot Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try

        Return sValue
    End Function

    Function Get_SystemReport(ByVal ReportName As String, ByVal Connect As String) As String
        ' Passes the fixed first argument "SYSTEM REPORTS" with ReportName and returns the first
        ' row's template_name, or "" when nothing is found or the call fails.
        Dim cmdPrm(1) As sp_Parms
        Dim sValue As String
        Dim Connection As OdbcConnection = OpenConnection(Connect)
        Dim dtrData As OdbcDataReader

        sValue = ""

        Try
            cmdPrm(0) = New sp_Parms("SYSTEM REPORTS", 50)
            cmdPrm(1) = New sp_Parms(ReportName, 50)

            dtrData = DBQuery(Connection, "get_menu_report ", cmdPrm, CommandType.StoredProcedure)

            If dtrData IsNot Nothing Then

                If dtrData.HasRows Then
                    dtrData.Read()
                    sValue = FieldToString(dtrData("template_name"))
                End If

                dtrData.Close()
            End If
        Catch ex As Exception

        Finally
            If Connection IsNot Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try

        Return sValue
    End Function

    Function GetReportClient(ByVal sClient As String, ByVal sReport As String, ByVal Connect As String, Optional sCustomer As String = "") As String

        ' Returns the first row's template_name for this client, report and customer, or "" on no
        ' row or an error; an omitted customer is sent as an empty string.
        Dim cmdPrm(2) As sp_Parms
        Dim sValue As String
        Dim Connection As OdbcConnection = OpenConnection(Connect)
        sValue = ""

        Dim dtrData As OdbcDataReader

        Try
            cmdPrm(0) = New sp_Parms(sClient, 50)
            cmdPrm(1) = New sp_Parms(sReport, 50)
            cmdPrm(2) = New sp_Parms(sCustomer, 50)

            dtrData = DBQuery(Connection, "report_template_get ", cmdPrm, CommandType.StoredProcedure)

            If dtrData IsNot Nothing Then

                If dtrData.HasRows Then
                    dtrData.Read()
                    sValue = FieldToString(dtrData("template_name"))
                End If

                dtrData.Close()
            End If
        Catch ex As Exception

        Finally
            If Connection IsNot Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try

        Return sValue

    End Function

    Function Get_Order_Header_Control(ByVal Client As String, ByVal OrderType As String, ByVal Connect As String) As String
        Dim cmdPrm(1) As sp_Parms
        Dim ControlString As String
        Dim Connection As OdbcConnection = OpenConnection(Connect)
        ' The default holds one character per status slot that Check_Header_Editable reads, and
        ' only the first slot, DATA ENTRY, is "Y", so without a stored string only data-entry
        ' headers count as editable.
        ControlString = "YNNNNNNNNN"

        Dim dtrData As OdbcDataReader

        Try
            cmdPrm(0) = New sp_Parms(Client, 50)
            cmdPrm(1) = New sp_Parms(OrderType, 50)

            dtrData = DBQuery(Connection, "get_client_control_string ", cmdPrm, CommandType.StoredProcedure)

            If dtrData IsNot Nothing Then

                If dtrData.HasRows Then
                    dtrData.Read()
                    ' A stored string replaces the default as it is, even if it is shorter than
                    ' ten characters.
                    ControlString = FieldToString(dtrData("control_string"))
                End If

                dtrData.Close()
            End If
        Catch ex As Exception

        Finally
            If Connection IsNot Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try

        Return ControlString

    End Function

    ''' <summary>
    ''' Maps the order status to one character position of ControlString and returns True when that
    ''' character is "Y". The status match ignores case through ToUpper, and a Nothing status fails
    ''' there.
    ''' </summary>
    Function Check_Header_Editable(ByVal ControlString As String, ByVal Status As String) As Boolean

        ' Each branch reads one fixed index from 0 to 9, and Substring throws when that index is
        ' past the end, so a ten-character string covers every status.
        Select Case Status.ToUpper()

            Case "DATA ENTRY"
                ' The comparison is case-sensitive, so a lowercase "y" counts as not editable.
                If ControlString.Substring(0, 1) = "Y" Then
                    Return True
                Else
                    Return False
                End If
            Case "WAITING"
                If ControlString.Substring(1, 1) = "Y" Then
                    Return True
                Else
                    Return False
                End If
            Case "BACK ORDER"
                If ControlString.Substring(2, 1) = "Y" Then
                    Return True
                Else
                    Return False
                End If
            Case "PUTAWAY", "IN PROGRESS"
                If ControlString.Substring(3, 1) = "Y" Then
                    Return True
                Else
                    Return False
                End If
            Case "PICKING"
                If ControlString.Substring(4, 1) = "Y" Then
                    Return True
                Else
                    Return False
                End If
            Case "PICKED"
                If ControlString.Substring(5, 1) = "Y" Then
                    Return True
                Else
                    Return False
                End If
            Case "DESPATCHED", "DO PRINT", "IN TRANSIT"
                If ControlString.Substring(6, 1) = "Y" Then
                    Return True
                Else
                    Return False
                End If
            Case "CLOSED", "CONFIRMED"
                If ControlString.Substring(7, 1) = "Y" Then
                    Return True
                Else
                    Return False
                End If
            Case "DELETED", "CANCELLED"
                If ControlString.Substring(8, 1) = "Y" Then
                    Return True
                Else
                    Return False
                End If
            Case Else
                ' Any status not listed above, including an empty one, uses the tenth character.
                If ControlString.Substring(9, 1) = "Y" Then
                    Return True
                Else
                    Return False
                End If
        End Select

    End Function

    ''' <summary>
    ''' Adds a trailing "%" unless the value already contains "%" anywhere, so "AB" becomes "AB%"
    ''' while "A%B" is returned unchanged; a Nothing value fails on IndexOf.
    ''' </summary>
    Function Wildcard(ByVal sValue As String) As String
        If sValue.IndexOf("%") >= 0 Then
            Return sValue
        Else
            Return sValue & "%"
        End If
    End Function

    ''' <summary>
    ''' True when get_order_type returns any row for OrderType, and the contents of that row are not
    ''' inspected.
    ''' </summary>
    Function Check_OrderType(ByVal OrderType As String, ByVal Connect As String) As Boolean

        Dim cmdPrm(0) As sp_Parms
        Dim RetCode As Boolean
        Dim Connection As OdbcConnection = OpenConnection(Connect)

        RetCode = False

        Dim dtrData As OdbcDataReader

        Try
            cmdPrm(0) = New sp_Parms(OrderType, 50)

            dtrData = DBQuery(Connection, "get_order_type ", cmdPrm, CommandType.StoredProcedure)

            If dtrData IsNot Nothing Then

                If dtrData.HasRows Then
                    RetCode = True
                End If

                dtrData.Close()
            End If
        Catch ex As Exception

        Finally
            If Connection IsNot Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try

        Return RetCode

    End Function

    ''' <summary>
    ''' Returns True on SQL_Success, throws an exception carrying the procedure's message on
    ''' SQL_Failure, and returns False for any other status.
    ''' </summary>
    Function Check_OrderGrade(ByVal Client As String, ByVal Customer As String, ByVal Order As String, ByVal Item As String, ByVal Grade As String, ByVal Connect As String) As Boolean
        Dim cmdPrm(4) As sp_Parms
        Dim RetCode As Integer
        Dim SQLmsg As String
        Dim Connection As OdbcConnection = OpenConnection(Connect)

        RetCode = SQL_Failure

        SQLmsg = ""

        Dim dtrData As OdbcDataReader

        Try
            cmdPrm(0) = New sp_Parms(Client, 50)
            cmdPrm(1) = New sp_Parms(Customer, 50)
            cmdPrm(2) = New sp_Parms(Order, 50)
            cmdPrm(3) = New sp_Parms(Item, 50)
            cmdPrm(4) = New sp_Parms(Grade, 50)

            dtrData = DBQuery(Connection, "check_valid_order_grade ", cmdPrm, CommandType.StoredProcedure)

            If dtrData IsNot Nothing Then

                If dtrData.HasRows Then
                    dtrData.Read()
                    RetCode = FieldToInteger(dtrData("sqlstatus"))
                    SQLmsg = FieldToString(dtrData("sqlmsg"))
                End If

                dtrData.Close()
            End If
        Catch ex As Exception
            ' The rethrow keeps only the message, and Finally still closes the connection before
            ' it propagates.
            Throw New Exception(ex.Message)
        Finally
            If Connection IsNot Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try

        ' RetCode starts as SQL_Failure, so an empty result or a Nothing reader also lands here
        ' and throws with an empty message.
        If RetCode = SQL_Failure Then
            Throw New Exception(SQLmsg)
        End If

        If RetCode = SQL_Success Then
            Return True
        Else
            Return False
        End If
    End Function

End Module
