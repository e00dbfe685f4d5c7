' Fills lookup grids from stored procedures, forwards page script helpers to WMSPDA.ClientScripts,
' walks a page's control tree to rewrite text, and trims scanned pallet codes in a separate
' module. Each lookup function follows the same path: clear the grid, run a procedure over ODBC,
' copy every reader row as strings into a help table, close the connection in Finally, then store
' the table in the shared ghelpTable and bind it at the requested page. The Msgbox overloads pass
' their text through clean_msg before handing it on, and one overload first replaces the text with
' a database lookup. Customise and Customise_Control recurse down to leaf controls and hand each
' leaf to Switch_Language.
Imports System
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Data.Odbc

Partial Module modPublic
#Region "LOV"
    ''' <summary>
    ''' Sends the client and reference as the two procedure parameters and copies five reader
    ''' fields, by column name, into the help table by position, so the order of Col must match the
    ''' order of the assignments below.
    ''' </summary>
    Public Function Load_Billable_Services(ByVal grd As DataGrid _
            , ByVal Client As String _
            , ByVal Ref As String _
            , ByVal iPage As Integer _
            , ByVal cnn As String) As Boolean

        Dim iConn As OdbcConnection = OpenConnection(cnn)
        Dim objDR As OdbcDataReader
        Dim param(1) As sp_Parms
        Dim Col() As String = {"Billing Group", "Billing Code", "Description", "UOM", "Qty"}
        Dim rs As DataTable = Create_HelpTable(Col)
        Dim rowNew As DataRow
        param(0) = New sp_Parms(Client, 50)
        param(1) = New sp_Parms(Ref, 50)
        ' Unbinding and resetting SelectedIndex before the query keeps a row highlighted in the
        ' previous list from carrying over into the new result set.
        grd.DataSource = Nothing
        grd.SelectedIndex = -1
        grd.DataBind()
        Try
            ' A reader that comes back as Nothing, or any exception in the Try, leaves the table
            ' with whatever rows were read so far, and the grid is still bound to it below.
            objDR = DBQuery(iConn, "acc_billable_service_get ", param, CommandType.StoredProcedure)
            If objDR IsNot Nothing Then
                If objDR.HasRows Then
                    While objDR.Read()
                        rowNew = rs.NewRow
                        rowNew(0) = FieldToString(objDR("billing_group"))
                        rowNew(1) = FieldToString(objDR("billing_code"))
                        rowNew(2) = FieldToString(objDR("description"))
                        rowNew(3) = FieldToString(objDR("uom"))
                        rowNew(4) = FieldToString(objDR("qty"))
                        rs.Rows.Add(rowNew)
                    End While
                End If
                objDR.Close()
            End If
        Catch ex As Exception
        Finally
            ' Closing in Finally releases the connection whether rows were read, none matched or
            ' the query threw.
            If iConn IsNot Nothing Then
                iConn.Close()
                iConn.Dispose()
            End If
        End Try
        'save the helptable in the variable
        ghelpTable = rs
        ' ghelpTable is set outside this method, and every lookup here overwrites it, so it only
        ' ever holds the table from the latest call.
        grd.DataSource = rs
        ' The page index is set before DataBind so the bind renders that page, for example iPage 0
        ' shows the first rows of the new table.
        grd.CurrentPageIndex = iPage
        grd.DataBind()
        grd.Visible = True
        ' Returns False both when nothing matched and when the query failed, so callers cannot
        ' tell these cases apart from the result alone.
        Return rs.Rows.Count > 0
    End Function
    ''' <summary>
    ''' Runs the same flow as Load_Billable_Services with a single user filter parameter, filling
    ''' columns for user ID, name, group, language and warehouse.
    ''' </summary>
    Public Function Help_UserID(ByVal grd As DataGrid, ByVal User As String, ByVal iPage As Integer, ByVal Connect As String) As Boolean

        Dim iConn As OdbcConnection = OpenConnection(Connect)
        Dim objDR As OdbcDataReader
        Dim param(0) As sp_Parms
        Dim Col() As String = {"User ID", "Name", "User Group", "Language", "Warehouse"}
        Dim rs As DataTable = Create_HelpTable(Col)
        Dim rowNew As DataRow

        param(0) = New sp_Parms(User, 50)
        grd.DataSource = Nothing
        grd.SelectedIndex = -1
        grd.DataBind()

        Try
            objDR = DBQuery(iConn, "get_user_profile ", param, CommandType.StoredProcedure)
            If objDR IsNot Nothing Then
                If objDR.HasRows Then
                    While objDR.Read()
                        rowNew = rs.NewRow
                        rowNew(0) = FieldToString(objDR("userid"))
                        rowNew(1) = FieldToString(objDR("username"))
                        rowNew(2) = FieldToString(objDR("user_group"))
                        rowNew(3) = FieldToString(objDR("language"))
                        rowNew(4) = FieldToString(objDR("warehouse"))
                        rs.Rows.Add(rowNew)
                    End While
                End If
                objDR.Close()
            End If
        Catch ex As Exception
        Finally
            If iConn IsNot Nothing Then
                iConn.Close()
                iConn.Dispose()
            End If
        End Try
        'save the helptable in the variable
        ghelpTable = rs
        grd.DataSource = rs
        grd.CurrentPageIndex = iPage
        grd.DataBind()
        grd.Visible = True
        Return rs.Rows.Count > 0
    End Function
    ''' <summary>
    ''' Runs the same flow with a single group filter; the access_level field is shown under the
    ''' column heading "Access".
    ''' </summary>
    Public Function Help_UserGroups(ByVal grd As DataGrid, ByVal Group As String, ByVal iPage As Integer, ByVal Connect As String) As Boolean

        Dim iConn As OdbcConnection = OpenConnection(Connect)
        Dim objDR As OdbcDataReader
        Dim param(0) As sp_Parms
        Dim Col() As String = {"User Group", "Group Name", "Access", "Max Task", "Warehouse"}
        Dim rs As DataTable = Create_HelpTable(Col)
        Dim rowNew As DataRow

        param(0) = New sp_Parms(Group, 50)
        grd.DataSource = Nothing
        grd.SelectedIndex = -1
        grd.DataBind()

        Try
            objDR = DBQuery(iConn, "rpt_user_groups ", param, CommandType.StoredProcedure)
            If objDR IsNot Nothing Then
                If objDR.HasRows Then
                    While objDR.Read()
                        rowNew = rs.NewRow
                        rowNew(0) = FieldToString(objDR("user_group"))
                        rowNew(1) = FieldToString(objDR("group_name"))
                        rowNew(2) = FieldToString(objDR("access_level"))
                        rowNew(3) = FieldToString(objDR("max_task"))
                        rowNew(4) = FieldToString(objDR("warehouse"))
                        rs.Rows.Add(rowNew)
                    End While
                End If
                objDR.Close()
            End If
        Catch ex As Exception
        Finally
            If iConn IsNot Nothing Then
                iConn.Close()
                iConn.Dispose()
            End If
        End Try
        'save the helptable in the variable
        ghelpTable = rs
        grd.DataSource = rs
        grd.CurrentPageIndex = iPage
        grd.DataBind()
        grd.Visible = True
        Return rs.Rows.Count > 0
    End Function
#End Region

#Region "ClientScripts Wrapper Repeater (avoid name space reference)"
    ''' <summary>
    ''' The setFocus and confirm wrappers pass their arguments through unchanged, while every Msgbox
    ''' overload escapes its text with clean_msg first.
    ''' </summary>
    Public Sub setFocus(ByVal pg As Page, ByVal pgElement As Control)
        WMSPDA.ClientScripts.setFocus(pg, pgElement)
    End Sub
    Public Sub setFocus(ByVal pg As Page, ByVal pgName As String, ByVal pgElement As Control)
        WMSPDA.ClientScripts.setFocus(pg, pgName, pgElement)
    End Sub
    Public Sub Msgbox(ByVal Msg As String)
        ' Passes Nothing for both page and element, leaving WMSPDA.ClientScripts to decide where
        ' the box appears.
        WMSPDA.ClientScripts.MsgBox(Nothing, Nothing, clean_msg(Msg))
    End Sub
    Public Sub Msgbox(ByVal pg As Page, ByVal pgElement As Control, ByVal Msg As String)
        WMSPDA.ClientScripts.MsgBox(pg, pgElement, clean_msg(Msg))
    End Sub
    Public Sub Msgbox(ByVal pg As Page, ByVal pgName As String, ByVal pgElement As Control, ByVal Msg As String)
        WMSPDA.ClientScripts.MsgBox(pg, pgName, pgElement, clean_msg(Msg))
    End Sub
    Public Sub Msgbox(ByVal pg As Page, ByVal pgElement As Control, ByVal Msg As String, ByVal User As String, ByVal Connect As String)
        ' Uses "Form1" as the form name when the caller gives none.
        Msgbox(pg, "Form1", pgElement, Msg, User, Connect)
    End Sub
    ''' <summary>
    ''' Sends the user and the message to the procedure and shows the msg column of the first row in
    ''' place of the text that was passed in.
    ''' </summary>
    Public Sub Msgbox(ByVal pg As Page, ByVal pgName As String, ByVal pgElement As Control, ByVal Msg As String, ByVal User As String, ByVal connect As String)
        Dim iConn As OdbcConnection = OpenConnection(connect)
        Dim objDR As OdbcDataReader
        Dim param(1) As sp_Parms
        Try
            param(0) = New sp_Parms(User, 50)
            param(1) = New sp_Parms(Msg, 512)
            objDR = DBQuery(iConn, "get_localised_msg ", param, CommandType.StoredProcedure)
            ' When the reader is Nothing, no box is shown at all.
            If objDR IsNot Nothing Then
                ' The result of Read is not checked, so when no row comes back, reading msg throws
                ' and the Catch shows that exception's text instead.
                objDR.Read()
                Msg = FieldToString(objDR("msg"))
                objDR.Close()
                WMSPDA.ClientScripts.MsgBox(pg, pgName, pgElement, clean_msg(Msg))
            End If
        Catch ex As Exception
            ' Errors are shown through the same script helper, so the user always sees some
            ' message when the lookup throws.
            WMSPDA.ClientScripts.MsgBox(pg, pgName, pgElement, clean_msg(ex.Message))
        Finally
            If iConn IsNot Nothing Then
                iConn.Close()
                iConn.Dispose()
            End If
        End Try

    End Sub
    Public Function NewSite(ByVal pg As Page, ByVal URL As String) As Boolean
        Return WMSPDA.ClientScripts.NewSite(pg, URL)
    End Function
    Public Sub LogoutExit(ByVal pgForm As Page, ByVal URL As String)
        WMSPDA.ClientScripts.LogoutExit(pgForm, URL)
    End Sub
    Public Sub LogoutClose(ByVal pgForm As Page)
        WMSPDA.ClientScripts.LogoutClose(pgForm)
    End Sub
    Public Function confirm(ByVal pg As Page, ByVal Msg As String) As Boolean
        Return WMSPDA.ClientScripts.Confirm(pg, Msg)
    End Function
    Public Function confirm(ByVal pg As Page, ByVal pgElement As Control, ByVal Msg As String) As Boolean
        Return WMSPDA.ClientScripts.Confirm(pg, pgElement, Msg)
    End Function
    Public Function confirm(ByVal pg As Page, ByVal pgName As String, ByVal pgElement As Control, ByVal Msg As String) As Boolean
        Return WMSPDA.ClientScripts.Confirm(pg, pgName, pgElement, Msg)
    End Function
    ''' <summary>
    ''' Escapes text for a single-quoted script string: a quote becomes a backslash and quote, LF
    ''' becomes \n and CR becomes \r, so "It's" followed by CR LF turns into It\'s\r\n.
    ''' </summary>
    Private Function clean_msg(ByVal msg As String) As String
        msg = msg.Replace("'", "\'")
        msg = msg.Replace(vbLf, "\n")
        msg = msg.Replace(vbCr, "\r")
        Return msg
    End Function

#End Region

#Region "Global Language Switcher"

#Region "LANG > 01"
    'Customises all available elements of a Page

    Public Sub Customise(ByVal frm As Page)
        Dim i As Integer
        'Loop through each control
        If frm.HasControls Then
            ' Hands each top-level control to Customise_Control, which does the descent into
            ' nested containers.
            For i = 0 To frm.Controls.Count - 1
                Customise_Control(frm.Controls(i))
            Next
        Else
            ' When the page has no child controls, the only action is a console message if a
            ' control named bxOption is found.
            If frm.FindControl("bxOption") IsNot Nothing Then
                Console.WriteLine("Found!")
            End If
        End If
    End Sub
#End Region

#Region "LANG > 02"
    ''' <summary>
    ''' Recurses depth first and passes only leaf controls to Switch_Language, so a container is
    ''' never changed itself: for a panel holding a label and a text box, only the label and the
    ''' text box reach Switch_Language.
    ''' </summary>
    Public Sub Customise_Control(ByVal Container As Control)
        Dim i As Integer
        'Loop through each control
        If Container.HasControls Then
            For i = 0 To Container.Controls.Count - 1
                Customise_Control(Container.Controls(i))
            Next
        Else
            Switch_Language(Container)
        End If
    End Sub
#End Region

#Region "LANG > 03"
    'Switch_Language is used to dynamically change and/or update a web page label to the appropriate 
    'language based on parameters passed in. The parameters passed in should be the variable name and 
    'the possible languages that can be used. 

    Private Sub Switch_Language(ByVal ctrl As Control)
        ' Both session entries are cast to ListBox; an entry holding another type throws
        ' InvalidCastException here, before any control is examined.
        Dim Site_Language As ListBox = CType(HttpContext.Current.Session("Site Language"), ListBox)
        Dim Default_Language As ListBox = CType(HttpContext.Current.Session("Default Language"), ListBox)
        Dim txt As TextBox
        Dim txth As HtmlControls.HtmlGenericControl
        'See what control we are dealing with
        If ctrl.GetType Is GetType(TextBox) Then
            ' The test uses exact type equality, so a control of a class derived from TextBox does
            ' not match this branch.
            txt = CType(ctrl, TextBox)
            ' Only boxes that already hold text are replaced; empty ones are left as they are.
            If txt.Text.Length > 0 Then
                txt.Text = "TEST data"
                Console.WriteLine(txt.ID)
            End If
        ElseIf ctrl.GetType Is GetType(HtmlControls.HtmlGenericControl) Then
            ' Exact match on HtmlGenericControl, which covers server-side tags such as div or span
            ' that have no more specific class.
            txth = CType(ctrl, HtmlControls.HtmlGenericControl)
            ' As with text boxes, an element with empty inner text is left unchanged.
            If txth.InnerText.Length > 0 Then
                txth.InnerText = "Replaced"
                Console.WriteLine(txth.ID)
            End If
        End If
    End Sub
    Private Sub Switch_Language(ByVal currPage As System.Web.UI.Page, ByVal currSess As System.Web.SessionState.HttpSessionState)

        Dim Site_Language As ListBox = CType(HttpContext.Current.Session("Site Language"), ListBox)
        Dim Default_Language As ListBox = CType(HttpContext.Current.Session("Default Language"), ListBox)
        Dim ctrl As Control
        Dim txt As TextBox
        Dim txth As HtmlControls.HtmlGenericControl
        currPage.HasControls()
        With ctrl
            'See what control we are dealing with
            If ctrl.GetType Is GetType(TextBox) Then
                txt = CType(ctrl, TextBox)
                If txt.Text.Length > 0 Then
                    txt.Text = "TEST data"
                    Console.WriteLine(txt.ID)
                End If
            ElseIf ctrl.GetType Is GetType(HtmlControls.HtmlGenericControl) Then
                txth = CType(ctrl, HtmlControls.HtmlGenericControl)
                If txth.InnerText.Length > 0 Then
                    txth.InnerText = "Replaced"
                    Console.WriteLine(txth.ID)
                End If
            End If
        End With
    End Sub
#End Region

#End Region

End Module

#Region "Warehouse Management System (WMS)"
''' <summary>
''' Holds string helpers for scanned pallet codes, separate from modPublic.
''' </summary>
Module modWMS
    'this function remove the last check digit from pallet ID after scanning - eg PL0000470 -> PL000047 - 15 July 2008
    Public Function FormatPallet(ByVal Pallet As String) As String
        ' The length check avoids calling Substring with a length of -1; a one-character input
        ' such as "A" returns "".
        If Pallet.Length > 0 Then
            Pallet = Pallet.Substring(0, Pallet.Length - 1)
            Return Pallet
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns False when the last character is "0" and True otherwise, so "PL0000470" gives False
    ''' and "PL0000471" gives True.
    ''' </summary>
    Public Function OriginalPallet(ByVal Pallet As String) As Boolean
        ' An empty string reaches End Function without a Return, so Visual Basic yields the
        ' Boolean default, False.
        If Pallet.Length > 0 Then
            If Pallet.Substring(Pallet.Length - 1) = "0" Then
                Return False
            Else
                Return True
            End If
        End If
    End Function
End Module
#End Region
