' Shared helpers for the web pages: settings read from the application configuration, a
' locale-aware number parser, encryption wrappers keyed by the product name, event-log writing,
' and loaders that run a stored procedure and either fill a list control from one result column or
' return a single value. Every database helper takes the same path: OpenConnection supplies an
' ODBC connection, an array of sp_Parms carries the arguments to DBQuery, the returned reader is
' read and closed, and the connection is closed and disposed in Finally. Errors inside that Try
' are swallowed, so callers see an empty list or a default string instead of an exception.
' ValueIntl needs gDecimalSymbol and gDigitGrouping to already hold the separators when it runs.
' Module members are shared, so each field holds one value for the whole application rather than
' one per user.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.Odbc
Imports System
Imports System.Data.SqlClient
Imports System.Timers
Imports System.Timers.Timer
Imports System.Diagnostics
Imports EncryptLib
Imports System.Configuration
Imports System.Drawing
Partial Module modPublic
    ''' <summary>
    ''' Status codes for success, warning and failure results.
    ''' </summary>
    Public Const SQL_Success As Integer = 0
    Public Const SQL_Warning As Integer = 1
    Public Const SQL_Failure As Integer = -1

    ''' <summary>
    ''' Identifiers for the currency fields of a locale, in the numbering used by the Windows locale
    ''' information API, declared as Long.
    ''' </summary>
    Public Const LOCALE_SCURRENCY As Long = &H14
    Public Const LOCALE_SINTLSYMBOL As Long = &H15
    Public Const LOCALE_SMONDECIMALSEP As Long = &H16
    Public Const LOCALE_SMONTHOUSANDSEP As Long = &H17
    Public Const LOCALE_SMONGROUPING As Long = &H18
    Public Const LOCALE_ICURRDIGITS As Long = &H19
    Public Const LOCALE_IINTLCURRDIGITS As Long = &H1A
    Public Const LOCALE_ICURRENCY As Long = &H1B
    Public Const LOCALE_INEGCURR As Long = &H1C
    Public Const LOCALE_IPOSSIGNPOSN As Long = &H52
    Public Const LOCALE_INEGSIGNPOSN As Long = &H53
    Public Const LOCALE_IPOSSYMPRECEDES As Long = &H54
    Public Const LOCALE_IPOSSEPBYSPACE As Long = &H55
    Public Const LOCALE_INEGSYMPRECEDES As Long = &H56
    Public Const LOCALE_INEGSEPBYSPACE As Long = &H57
    Public Const LOCALE_SENGCURRNAME As Long = &H1007
    Public Const LOCALE_SNATIVECURRNAME As Long = &H1008

    ''' <summary>
    ''' These are read once, when the module is first used; a missing key leaves the field Nothing.
    ''' Apps_Name is also the cipher key in Encrypt and the event source name in Log_To_EventLogs.
    ''' </summary>
    Public Apps_Name As String = ConfigurationManager.AppSettings("ProductName")
    Public HomePage As String = ConfigurationManager.AppSettings("Home")
    Public MenuMode As String = ConfigurationManager.AppSettings("Menu Mode")

    ''' <summary>
    ''' VBFixedString only affects VB file I/O and marshalling, so these fields are not cut to one
    ''' character on assignment. ValueIntl uses them as the group and decimal separators.
    ''' </summary>
    <VBFixedString(1)> Public gDecimalSymbol As String
    <VBFixedString(1)> Public gDigitGrouping As String

    Public gValidNumericChars As String

    Public gVMIclient As String
    Public gVMIWarehouse As String

    Public gFormatNumeric As String
    Public gFormatCurrency As String

    Public rpt_lblpar As String
    Public pntr_Client As Integer
    ''' <summary>
    ''' In VB.NET the single As String applies to every name in the list, so all nine fields are
    ''' strings.
    ''' </summary>
    Public EnabledParm1, EnabledParm2, EnabledParm3, EnabledParm4, EnabledParm5, EnabledParm6, EnabledParm7, EnabledParm8, EnabledParm9 As String
    Public Single_ClientOnly As String

    Public gReportName As String
    Public gTabOption As String
    Public gDate_Format As String

    Public ghelpTable As DataTable
    ''' <summary>
    ''' Turns locale-formatted text into a Double in two steps: it strips the group separator, then
    ''' swaps the locale decimal symbol for a point so that Val can read it. With grouping "." and
    ''' decimal ",", "1.234,5" becomes "1234,5", then "1234.5", then 1234.5. The order matters,
    ''' because swapping first would turn the decimal comma into a point that the group strip then
    ''' removes.
    ''' </summary>
    Public Function ValueIntl(ByVal sValue As String) As Double
        'converts culture-specific alphanumeric to Invariant double
        '   Removes Tousands separator and

        Dim lValue As Double

        'trim out group separator, if any
        'and set decimal point (reg and intl use same decimal point - comma)
        sValue = Replace(sValue, gDigitGrouping, "")
        ' Skipped when the decimal symbol is already a point, since Val only recognises a point as
        ' the decimal separator.
        If gDecimalSymbol <> "." Then
            sValue = Replace(sValue, gDecimalSymbol, ".")
        End If

        ' Blank or all-space input leaves lValue at 0. Val reads the leading numeric part and
        ' stops at the first character it cannot parse, so "12.5kg" gives 12.5 and "abc" gives 0.
        If Trim(sValue) <> "" Then 'not blank so make it numeric
            lValue = Val(sValue)
        End If
        Return lValue
    End Function

    ''' <summary>
    ''' One entry point for both directions: Show=True decrypts DataString, and the default encrypts
    ''' it. Both use Apps_Name as the key, so changing the ProductName setting changes the key for
    ''' both.
    ''' </summary>
    Public Function Encrypt(ByVal DataString As String, Optional ByVal Show As Boolean = False) As String
        '***	Project : EncryptLib						*****
        '***	Program : Sample                        *****
        '***	Modified: 18.04.2008										*****

        Dim objCipher As New Cipher


        If Show Then
            Return objCipher.Decrypt(Apps_Name, DataString)  'DATAKEY OF THE NAMES IN THE TABLE
        End If
        Return objCipher.Encrypt(Apps_Name, DataString)
    End Function
    ''' <summary>
    ''' Maps the Encryption application setting, lower-cased, to a Cipher algorithm. If the setting
    ''' is absent, ToLower is called on Nothing and throws before the default case can apply.
    ''' </summary>
    Public Function Encryption_Algorithm() As Cipher.Algorithm
        '*****************************************************************************
        '   List of Algorithm in Encrypt Library
        '   DES          =  0
        '   RC2          =  1
        '   RIPDEMI      =  2
        '   TRIPLEDES    =  3
        '   CYSAZO DES  =  4
        '   CUSTOM CYSAZO = 5
        '   MD5          ==  6
        '   SHA1         ==  7
        '   SHA256       ==  8
        '   SHA384       ==  9
        '   SHA512       ==  10
        '*****************************************************************************

        Select Case ConfigurationManager.AppSettings("Encryption").ToLower
            Case "des"
                Return Cipher.Algorithm.DES
            Case "rc2"
                Return Cipher.Algorithm.RC2
            Case "tripledes"
                Return Cipher.Algorithm.TripleDES
            ' The setting text "cysazo" selects CrystalDES, and "custom" selects CustomCrystal.
            Case "cysazo"
                Return Cipher.Algorithm.CrystalDES
            Case "custom"
                Return Cipher.Algorithm.CustomCrystal
            Case "md5"
                Return Cipher.Algorithm.MD5
            Case "sha1"
                Return Cipher.Algorithm.SHA1
            Case "sha256"
                Return Cipher.Algorithm.SHA256
            Case "sha384"
                Return Cipher.Algorithm.SHA384
            Case "sha512"
                Return Cipher.Algorithm.SHA512

            ' Any text not matched above, such as "aes" or "ripdemi", returns Rijndael.
            Case Else 'default value
                Return Cipher.Algorithm.Rijndael

        End Select

    End Function

    ''' <summary>
    ''' Routes an activity record to a log chosen by the Event Log setting. Any exception, including
    ''' one from creating or writing the event source, is caught and discarded, so logging never
    ''' interrupts the caller.
    ''' </summary>
    Public Function Lodge_Activity(ByVal sUser As String, ByVal Activity As String, ByVal msgType As String, ByVal msg As String, ByVal Connect As String) As String
        Dim sReturn As String


        Try
            Dim type As String = ConfigurationManager.AppSettings("Event Log")

            ' Only the value "Event Log" writes anything; any other value, or a missing key, makes
            ' the call do nothing.
            Select Case type
                Case "Event Log"
                    Log_To_EventLogs(sUser, Activity, msgType, msg)

            End Select

        Catch ex As Exception

        End Try

        ' sReturn is never assigned, so this always returns Nothing.
        Return sReturn
    End Function

    Private Function Log_To_Database(ByVal sUser As String, ByVal Activity As String, ByVal msgType As String, ByVal msg As String, ByVal Connect As String) As String
        Dim dbSQL As OdbcConnection

        Dim sReturn, type As String

        type = ConfigurationManager.AppSettings("Event Log")

        dbSQL = OpenConnection(Connect)

        Return sReturn
    End Function


    ''' <summary>
    ''' Writes one Error entry to the Windows event log under the source Apps_Name. The Source
    ''' variable is reused to hold the name of the log that source belongs to.
    ''' </summary>
    Private Function Log_To_EventLogs(ByVal sUser As String, ByVal Activity As String, ByVal msgType As String, ByVal msg As String) As Boolean
        Dim Source As String = Activity

        Dim eventID As Int16
        Dim catID As Int32

        Dim myLog As New EventLog

        Dim entryType As EventLogEntryType
        Dim message As String
        Dim I As Integer
        Dim myByteArray(3) As Byte

        ' On the first call, Apps_Name is registered as a source in a log named after Activity,
        ' and Source keeps that name. On later calls Activity is ignored, and the log already
        ' registered for the source is looked up on the local machine ".". Creating a source needs
        ' rights to the event log configuration, and a failure here reaches the Catch in
        ' Lodge_Activity.
        If Not EventLog.SourceExists(Apps_Name) Then
            EventLog.CreateEventSource(Apps_Name, Activity)
        Else
            Source = EventLog.LogNameFromSourceName(Apps_Name, ".")
        End If

        ' Source and log are both set on the instance, so WriteEntry targets the log that the
        ' Apps_Name source is registered to.
        myLog.Source = Apps_Name
        myLog.Log = Source
        ''' ======================================================

        message = msgType & " [" & sUser & "]" & vbCrLf & msg

        ' Every entry is an Error, whatever msgType says. msgType only appears in the text built
        ' above: for msgType "Login", user "u1" and msg "ok", the text is "Login [u1]", a line
        ' break, then "ok".
        entryType = EventLogEntryType.Error

        ' WriteEntry takes the event ID before the category, so this entry is recorded with event
        ' ID 1000 and category 1.
        catID = 1000
        eventID = 1

        ' Create a Byte array to hold binary data. 
        For I = 0 To 3
            myByteArray(I) = &H1
        Next

        Console.WriteLine("Writing to EventLog.. ")
        ' The function has no Return statement, so its result is False even after a successful
        ' write.
        myLog.WriteEntry(message, entryType, catID, eventID)

    End Function

    ''' <summary>
    ''' Looks up a group's display name through rpt_user_group and returns group_name from the first
    ''' row only.
    ''' </summary>
    Public Function Read_GroupName(ByVal sGroup As String, ByVal Connect As String) As String
        Dim dbCommand As OdbcDataReader
        Dim sReturn As String

        ' OpenConnection runs before the Try, so if it throws, the exception reaches the caller
        ' and the Finally cleanup does not run; the same holds in every loader below.
        Dim dbSQL As OdbcConnection = OpenConnection(Connect)

        Try
            With dbSQL
                '--- Obtain sTab Record ---------------------------------------

                With dbCommand
                    Dim param(0) As sp_Parms

                    param(0) = New sp_Parms(sGroup, 50)

                    dbCommand = DBQuery(dbSQL, "rpt_user_group ", param, CommandType.StoredProcedure)

                    If dbCommand IsNot Nothing Then
                        If dbCommand.HasRows Then
                            dbCommand.Read()

                            sReturn = FieldToString(dbCommand("group_name"))
                        End If
                        dbCommand.Close()
                    End If
                End With

            End With
        Catch ex As Exception

        Finally
            If dbSQL IsNot Nothing Then
                dbSQL.Close()
                dbSQL.Dispose()
            End If
        End Try

        ' sReturn is never initialised here, so a missing row or a caught error returns Nothing,
        ' unlike the "" returned by the other readers.
        Return sReturn
    End Function

    ''' <summary>
    ''' Returns the description of a language code from rpt_language_type. The result is "" when
    ''' there is no row or an error occurs, and only the first row is used.
    ''' </summary>
    Public Function Read_Language_Description(ByVal sLang As String, ByVal Connect As String) As String
        Dim dbSQL As OdbcConnection = OpenConnection(Connect)
        Dim dbCommand As OdbcDataReader
        Dim sReturn As String

        sReturn = ""

        Try
            With dbSQL
                '--- Obtain sTab Record ---------------------------------------

                Dim param(0) As sp_Parms

                param(0) = New sp_Parms(sLang, 50)

                dbCommand = DBQuery(dbSQL, "rpt_language_type ", param, CommandType.StoredProcedure)

                If dbCommand IsNot Nothing Then
                    If dbCommand.HasRows Then
                        dbCommand.Read()

                        sReturn = FieldToString(dbCommand("description"))
                    End If
                    dbCommand.Close()
                End If

            End With
        Catch ex As Exception

        Finally
            If dbSQL IsNot Nothing Then
                dbSQL.Close()
                dbSQL.Dispose()
            End If
        End Try

        Return sReturn
    End Function

    ''' <summary>
    ''' Clears the list box and puts into it the operator user ID that get_task_operator returns for
    ''' the task, warehouse and client. Returns whether an ID was added.
    ''' </summary>
    Public Function Load_Task_Operator(ByVal ctlBox As ListBox, ByVal Task As String, ByVal Whse As String, ByVal Client As String, ByVal Connect As String) As Boolean
        Dim dbSQL As OdbcConnection = OpenConnection(Connect)
        Dim dbCommand As OdbcDataReader

        ctlBox.Items.Clear()

        Try
            With dbSQL
                '--- Obtain sTab Record ---------------------------------------

                Dim param(2) As sp_Parms

                ' Only the task code is upper-cased; warehouse and client are passed as given.
                param(0) = New sp_Parms(Task.ToUpper, 10)
                param(1) = New sp_Parms(Whse, 50)
                param(2) = New sp_Parms(Client, 50)

                dbCommand = DBQuery(dbSQL, "get_task_operator ", param, CommandType.StoredProcedure)

                If dbCommand IsNot Nothing Then
                    If dbCommand.HasRows Then
                        ' Only the first row is read, so the box ends with at most one user ID
                        ' even if the procedure returns more.
                        dbCommand.Read()

                        ctlBox.Items.Add(FieldToString(dbCommand("userid")))
                    End If

                    dbCommand.Close()

                End If

            End With
        Catch ex As Exception

        Finally
            ' This runs even after an error, so the box is shown empty rather than left hidden.
            ctlBox.Visible = True
            If dbSQL IsNot Nothing Then
                dbSQL.Close()
                dbSQL.Dispose()
            End If
        End Try

        Return ctlBox.Items.Count > 0
    End Function

    ''' <summary>
    ''' Reads one configuration value: sKey selects the row through get_system_config, and
    ''' sAttribute names the column to return from the first row.
    ''' </summary>
    Public Function Read_System_Attribute(ByVal sAttribute As String, ByVal sKey As String, ByVal Connect As String) As String
        Dim dbSQL As OdbcConnection = OpenConnection(Connect)
        Dim dbCommand As OdbcDataReader
        Dim sReturn As String

        sReturn = ""

        Try
            With dbSQL
                '--- Obtain sTab Record ---------------------------------------

                Dim param(0) As sp_Parms

                param(0) = New sp_Parms(sKey, 50)

                dbCommand = DBQuery(dbSQL, "get_system_config ", param, CommandType.StoredProcedure)

                If dbCommand IsNot Nothing Then
                    If dbCommand.HasRows Then
                        dbCommand.Read()

                        ' The caller chooses the column. A name not in the result makes the reader
                        ' throw IndexOutOfRangeException, which is caught, and the method returns
                        ' "".
                        sReturn = FieldToString(dbCommand(sAttribute))
                    End If
                    dbCommand.Close()
                End If

            End With
        Catch ex As Exception

        Finally
            If dbSQL IsNot Nothing Then
                dbSQL.Close()
                dbSQL.Dispose()
            End If
        End Try

        Return sReturn
    End Function

    ''' <summary>
    ''' Refills a drop-down with the codes that get_validation_code returns for a field and table,
    ''' in reader order. An error part-way through leaves the items added so far, and the box is
    ''' made visible in every case.
    ''' </summary>
    Public Sub Load_ComboBox(ByRef ctlBox As DropDownList, ByVal Field As String, ByVal Table As String, ByVal connect As String)
        Dim dbSQL As OdbcConnection = OpenConnection(connect)
        Dim dbCommand As OdbcDataReader

        ctlBox.Items.Clear()

        Try
            With dbSQL
                '--- Obtain sTab Record ---------------------------------------

                Dim param(1) As sp_Parms

                param(0) = New sp_Parms(Field, 50)
                param(1) = New sp_Parms(Table, 50)

                dbCommand = DBQuery(dbSQL, "get_validation_code ", param, CommandType.StoredProcedure)

                If dbCommand IsNot Nothing Then
                    While (dbCommand.Read())
                        ' Field is both the first procedure argument and the name of the result
                        ' column read here, so the procedure must return a column with that exact
                        ' name.
                        ctlBox.Items.Add(FieldToString(dbCommand(Field)))
                    End While
                    dbCommand.Close()

                End If


            End With
        Catch ex As Exception

        Finally
            ctlBox.Visible = True
            If dbSQL IsNot Nothing Then
                dbSQL.Close()
                dbSQL.Dispose()
            End If
        End Try
        ctlBox.Visible = True
    End Sub

    ''' <summary>
    ''' ListBox overload of the drop-down loader above, with the same procedure, arguments and
    ''' column.
    ''' </summary>
    Public Sub Load_ComboBox(ByRef ctlBox As ListBox, ByVal Field As String, ByVal Table As String, ByVal connect As String)
        Dim dbSQL As OdbcConnection = OpenConnection(connect)
        Dim dbCommand As OdbcDataReader

        ctlBox.Items.Clear()

        Try
            With dbSQL
                '--- Obtain sTab Record ---------------------------------------

                Dim param(1) As sp_Parms


                param(0) = New sp_Parms(Field, 50)
                param(1) = New sp_Parms(Table, 50)

                dbCommand = DBQuery(dbSQL, "get_validation_code ", param, CommandType.StoredProcedure)

                If dbCommand IsNot Nothing Then

                    While (dbCommand.Read())
                        ctlBox.Items.Add(FieldToString(dbCommand(Field)))
                    End While
                    dbCommand.Close()

                End If


            End With
        Catch ex As Exception

        Finally
            ctlBox.Visible = True
            If dbSQL IsNot Nothing Then
                dbSQL.Close()
                dbSQL.Dispose()
            End If
        End Try
        ctlBox.Visible = True
    End Sub
    ''' <summary>
    ''' Same as Load_ComboBox, but also passes Client as a third argument, to get_validation_code2.
    ''' </summary>
    Public Sub Load_ComboBoxClient(ByRef ctlBox As ListBox, ByVal Field As String, ByVal Table As String, ByVal Client As String, ByVal Connect As String)
        Dim dbSQL As OdbcConnection = OpenConnection(Connect)
        Dim dbCommand As OdbcDataReader

        ctlBox.Items.Clear()

        Try
            With dbSQL
                '--- Obtain sTab Record ---------------------------------------

                Dim param(2) As sp_Parms


                param(0) = New sp_Parms(Field, 50)
                param(1) = New sp_Parms(Table, 50)
                param(2) = New sp_Parms(Client, 50)

                dbCommand = DBQuery(dbSQL, "get_validation_code2 ", param, CommandType.StoredProcedure)

                If dbCommand IsNot Nothing Then

                    While (dbCommand.Read())
                        ctlBox.Items.Add(FieldToString(dbCommand(Field)))
                    End While
                    dbCommand.Close()

                End If


            End With
        Catch ex As Exception

        Finally
            ctlBox.Visible = True
            If dbSQL IsNot Nothing Then
                dbSQL.Close()
                dbSQL.Dispose()
            End If
        End Try
        ctlBox.Visible = True
    End Sub

    ''' <summary>
    ''' Fills the list with the clients returned by get_user_client for the user. When sClient is
    ''' not empty, only clients starting with it are kept.
    ''' </summary>
    Public Sub Load_Client(ByRef ctlBox As ListBox, ByVal UserID As String, ByVal connect As String, Optional ByVal sClient As String = "")
        Dim dbSQL As OdbcConnection = OpenConnection(connect)
        Dim dbCommand As OdbcDataReader
        Dim Field As String = "client"

        ' Only the filter is upper-cased; the stored values are compared as returned, so the match
        ' is sensitive to how they are stored.
        sClient = sClient.ToUpper
        ctlBox.Items.Clear()

        Try
            With dbSQL
                '--- Obtain sTab Record ---------------------------------------

                Dim param(0) As sp_Parms

                param(0) = New sp_Parms(UserID, 50)

                dbCommand = DBQuery(dbSQL, "get_user_client ", param, CommandType.StoredProcedure)

                If dbCommand IsNot Nothing Then

                    While (dbCommand.Read())
                        If sClient = "" Then
                            ctlBox.Items.Add(FieldToString(dbCommand(Field)))
                        ElseIf sClient = Left(FieldToString(dbCommand(Field)), Len(sClient)) Then
                            ctlBox.Items.Add(FieldToString(dbCommand(Field)))
                        End If

                    End While
                    dbCommand.Close()

                End If


            End With
        Catch ex As Exception

        Finally
            ctlBox.Visible = True
            If dbSQL IsNot Nothing Then
                dbSQL.Close()
                dbSQL.Dispose()
            End If
        End Try
        ctlBox.Visible = True
    End Sub
    ''' <summary>
    ''' Drop-down variant of Load_Client, with no prefix filter.
    ''' </summary>
    Public Sub Load_Client(ByRef ctlBox As DropDownList, ByVal UserID As String, ByVal connect As String)
        Dim dbSQL As OdbcConnection = OpenConnection(connect)
        Dim dbCommand As OdbcDataReader
        Dim Field As String = "client"

        ctlBox.Items.Clear()

        Try
            With dbSQL
                '--- Obtain sTab Record ---------------------------------------

                Dim param(0) As sp_Parms

                param(0) = New sp_Parms(UserID, 50)

                dbCommand = DBQuery(dbSQL, "get_user_client ", param, CommandType.StoredProcedure)

                If dbCommand IsNot Nothing Then

                    While (dbCommand.Read())
                        ctlBox.Items.Add(FieldToString(dbCommand(Field)))
                    End While
                    dbCommand.Close()

                End If


            End With
        Catch ex As Exception

        Finally
            ctlBox.Visible = True
            If dbSQL IsNot Nothing Then
                dbSQL.Close()
                dbSQL.Dispose()
            End If
        End Try
        ctlBox.Visible = True
    End Sub
    ''' <summary>
    ''' Lists the customer_name column of get_client_customer for a client. It uses the same
    ''' procedure as Load_Client_Customer, which reads the customer column instead.
    ''' </summary>
    Public Sub Load_Client_CustomerName(ByRef ctlBox As ListBox, ByVal sClient As String, ByVal connect As String)
        Dim dbSQL As OdbcConnection = OpenConnection(connect)
        Dim dbCommand As OdbcDataReader

        ctlBox.Items.Clear()

        Try
            With dbSQL
                '--- Obtain sTab Record ---------------------------------------

                Dim param(0) As sp_Parms

                param(0) = New sp_Parms(sClient, 50)

                dbCommand = DBQuery(dbSQL, "get_client_customer ", param, CommandType.StoredProcedure)

                If dbCommand IsNot Nothing Then

                    While (dbCommand.Read())
                        ctlBox.Items.Add(FieldToString(dbCommand("customer_name")))
                    End While
                    dbCommand.Close()

                End If


            End With
        Catch ex As Exception

        Finally
            ctlBox.Visible = True
            If dbSQL IsNot Nothing Then
                dbSQL.Close()
                dbSQL.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Lists the customer codes, from the customer column, that get_client_customer returns for the
    ''' client.
    ''' </summary>
    Public Sub Load_Client_Customer(ByRef ctlBox As ListBox, ByVal sClient As String, ByVal connect As String)
        Dim dbSQL As OdbcConnection = OpenConnection(connect)
        Dim dbCommand As OdbcDataReader

        ctlBox.Items.Clear()

        Try
            With dbSQL
                '--- Obtain sTab Record ---------------------------------------

                Dim param(0) As sp_Parms

                param(0) = New sp_Parms(sClient, 50)

                dbCommand = DBQuery(dbSQL, "get_client_customer ", param, CommandType.StoredProcedure)

                If dbCommand IsNot Nothing Then

                    While (dbCommand.Read())
                        ctlBox.Items.Add(FieldToString(dbCommand("customer")))
                    End While
                    dbCommand.Close()

                End If


            End With
        Catch ex As Exception

        Finally
            ctlBox.Visible = True
            If dbSQL IsNot Nothing Then
                dbSQL.Close()
                dbSQL.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Drop-down version of Load_Client_Customer, reading the same column.
    ''' </summary>
    Public Sub Load_Client_Customer(ByRef ctlBox As DropDownList, ByVal sClient As String, ByVal connect As String)
        Dim dbSQL As OdbcConnection = OpenConnection(connect)
        Dim dbCommand As OdbcDataReader

        ctlBox.Items.Clear()

        Try
            With dbSQL
                '--- Obtain sTab Record ---------------------------------------

                Dim param(0) As sp_Parms

                param(0) = New sp_Parms(sClient, 50)

                dbCommand = DBQuery(dbSQL, "get_client_customer ", param, CommandType.StoredProcedure)

                If dbCommand IsNot Nothing Then

                    While (dbCommand.Read())
                        ctlBox.Items.Add(FieldToString(dbCommand("customer")))
                    End While
                    dbCommand.Close()

                End If


            End With
        Catch ex As Exception

        Finally
            ctlBox.Visible = True
            If dbSQL IsNot Nothing Then
                dbSQL.Close()
                dbSQL.Dispose()
            End If
        End Try
        ctlBox.Visible = True
    End Sub
    ''' <summary>
    ''' Fills a drop-down with the param_code values of rpt_parameter_tbl_list for a reference.
    ''' </summary>
    Public Sub Load_Parameter(ByRef ctlBox As DropDownList, ByVal sRef As String, ByVal connect As String)
        Dim dbSQL As OdbcConnection = OpenConnection(connect)
        Dim dbCommand As OdbcDataReader

        ctlBox.Items.Clear()

        ' The blank item is added before the query, so index 0 is always the empty choice, and it
        ' remains there even if the query fails.
        ctlBox.Items.Add("")

        Try
            With dbSQL
                '--- Obtain sTab Record ---------------------------------------

                Dim param(0) As sp_Parms

                param(0) = New sp_Parms(sRef, 50)

                dbCommand = DBQuery(dbSQL, "rpt_parameter_tbl_list ", param, CommandType.StoredProcedure)

                If dbCommand IsNot Nothing Then

                    While (dbCommand.Read())
                        ctlBox.Items.Add(FieldToString(dbCommand("param_code")))
                    End While
                    dbCommand.Close()

                End If


            End With
        Catch ex As Exception

        Finally
            ctlBox.Visible = True
            If dbSQL IsNot Nothing Then
                dbSQL.Close()
                dbSQL.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' ListBox version of the loader above, without the leading blank item.
    ''' </summary>
    Public Sub Load_Parameter(ByRef ctlBox As ListBox, ByVal sRef As String, ByVal connect As String)
        Dim dbSQL As OdbcConnection = OpenConnection(connect)
        Dim dbCommand As OdbcDataReader

        ctlBox.Items.Clear()

        Try
            With dbSQL
                '--- Obtain sTab Record ---------------------------------------

                Dim param(0) As sp_Parms

                param(0) = New sp_Parms(sRef, 50)

                dbCommand = DBQuery(dbSQL, "rpt_parameter_tbl_list ", param, CommandType.StoredProcedure)

                If dbCommand IsNot Nothing Then

                    While (dbCommand.Read())
                        ctlBox.Items.Add(FieldToString(dbCommand("param_code")))
                    End While
                    dbCommand.Close()

                End If


            End With
        Catch ex As Exception

        Finally
            ctlBox.Visible = True
            If dbSQL IsNot Nothing Then
                dbSQL.Close()
                dbSQL.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Lists the param_code column of client_stockowner_get for the reference given.
    ''' </summary>
    Public Sub Load_StockOwner(ByRef ctlBox As ListBox, ByVal sRef As String, ByVal connect As String)
        Dim dbSQL As OdbcConnection = OpenConnection(connect)
        Dim dbCommand As OdbcDataReader

        ctlBox.Items.Clear()

        Try
            With dbSQL
                '--- Obtain sTab Record ---------------------------------------

                Dim param(0) As sp_Parms

                param(0) = New sp_Parms(sRef, 50)

                dbCommand = DBQuery(dbSQL, "client_stockowner_get ", param, CommandType.StoredProcedure)

                If dbCommand IsNot Nothing Then

                    While (dbCommand.Read())
                        ctlBox.Items.Add(FieldToString(dbCommand("param_code")))
                    End While
                    dbCommand.Close()

                End If


            End With
        Catch ex As Exception

        Finally
            ctlBox.Visible = True
            If dbSQL IsNot Nothing Then
                dbSQL.Close()
                dbSQL.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Fills the list from parameter_get with four arguments: the reference, an empty string, a
    ''' sort flag and a group.
    ''' </summary>
    Public Sub Load_Parameter(ByRef ctlBox As ListBox, ByVal sRef As String, ByVal connect As String, ByVal sGroup As String, Optional ByVal bSort As Boolean = True)
        Dim dbSQL As OdbcConnection = OpenConnection(connect)
        Dim dbCommand As OdbcDataReader
        Dim sReturn As String


        sReturn = ""

        ctlBox.Items.Clear()

        Try
            With dbSQL
                '--- Obtain sTab Record ---------------------------------------

                Dim param(3) As sp_Parms

                param(0) = New sp_Parms(sRef, 50)
                ' sReturn is still "" at this point, so the second argument is always an empty
                ' string.
                param(1) = New sp_Parms(sReturn, 50)
                ' bSort True sends "Y" and False sends "DS". IIf returns Object, hence the CStr.
                param(2) = New sp_Parms(CStr(IIf(bSort, "Y", "DS")), 30)
                param(3) = New sp_Parms(sGroup, 30)

                dbCommand = DBQuery(dbSQL, "parameter_get ", param, CommandType.StoredProcedure)

                If dbCommand IsNot Nothing Then

                    While (dbCommand.Read())
                        ctlBox.Items.Add(FieldToString(dbCommand("param_code")))
                    End While
                    dbCommand.Close()

                End If


            End With
        Catch ex As Exception

        Finally
            ctlBox.Visible = True
            If dbSQL IsNot Nothing Then
                dbSQL.Close()
                dbSQL.Dispose()
            End If
        End Try

    End Sub
End Module
