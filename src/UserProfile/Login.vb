Imports System.Data.Odbc
Imports System.Web.UI.WebControls
Imports System.Web.UI

Namespace UserProfile
''' <summary>
''' Authenticates users of the application against an ODBC data source through stored procedures,
''' and loads system configuration, license, company and user profile data into the public
''' Connection, User, Company and License objects. Every query method opens a fresh connection from
''' the encrypted string held in cnn, so whatever last replaced cnn decides the credentials for the
''' calls that follow. SignOn is the central path: it checks the password, may run first-time
''' administrator setup, switches cnn to the database account and then reads the user profile.
''' Status text from the database is kept in Message, and failed sign-ons with no result row are
''' counted in Attempts.
''' </summary>
Public Class Login
    ''' <summary>
    ''' Status value from the password check that sends SignOn into first-time administrator setup
    ''' instead of the normal account switch.
    ''' </summary>
    Private Const SQL_Defaults As Integer = 100

    'Database connection properties
    Private AppsTitle As String = System.Configuration.ConfigurationManager.AppSettings("ProductName")
    ''' <summary>
    ''' Field initializers run before either constructor body, so cnn is always built from the
    ''' "Login UID" and "Login PWD" settings, and a title passed to New(AppsName) does not affect
    ''' it.
    ''' </summary>
    Private Country As String = System.Configuration.ConfigurationManager.AppSettings("Country")
    Private cnn As String = DBConnection(System.Configuration.ConfigurationManager.AppSettings("Login UID"), _
                                    System.Configuration.ConfigurationManager.AppSettings("Login PWD"))
    ''' <summary>
    ''' Counts sign-ons whose password check returned no rows; a check that returns a failing status
    ''' row does not increase it.
    ''' </summary>
    Private iAttempt As Int32 = 0
    Private cls_Msg As String = ""

    Public Connection As New DatabaseInfo
    Public User As New UserInfo
    Public Company As New CompanyInfo
    Public License As New LicenseInfo

#Region "Library Routines"
    ''' <summary>
    ''' Formats an MSDASQL DSN string from the "Login DSN" setting, the user and the password passed
    ''' through Encrypt(Pwd, True), then passes the whole string through Encrypt(…, False); the
    ''' result is the form stored in cnn and handed to OpenConnection.
    ''' </summary>
    Private Function DBConnection(ByVal User As String, ByVal Pwd As String) As String
        Dim sVal As String
        sVal = String.Format("Provider=MSDASQL; DSN={0}; UID={1}; PWD={2} ", System.Configuration.ConfigurationManager.AppSettings("Login DSN"), User, _
                             Encrypt(Pwd, True))
        Return Encrypt(sVal, False)
    End Function
    ''' <summary>
    ''' Maps an algorithm name to the cipher enum without regard to case, so "DES3" gives
    ''' des_Triple, and any unrecognised name, such as "aes", gives Default_Algorithm.
    ''' </summary>
    Private Function Algorithm(ByVal Algo As String) As EncryptLib.Cipher.Algorithm
        Select Case Algo.ToLower
            Case "des" : Return EncryptLib.Cipher.Algorithm.des_Algorithm
            Case "des3" : Return EncryptLib.Cipher.Algorithm.des_Triple
            Case "cysazo" : Return EncryptLib.Cipher.Algorithm.des_Cysazo
            Case "custom" : Return EncryptLib.Cipher.Algorithm.des_Custom
            Case "rc2" : Return EncryptLib.Cipher.Algorithm.RCrpt2
            Case Else : Return EncryptLib.Cipher.Algorithm.Default_Algorithm
        End Select
    End Function

#End Region

#Region "Class Properties"
    Public Sub New()
        Attempts = 0
    End Sub
    ''' <summary>
    ''' The title given here replaces the ProductName setting and is later the key
    ''' Change_DBO_Password uses to decrypt and re-encrypt the stored database password.
    ''' </summary>
    Public Sub New(ByVal AppsName As String)
        Attempts = 0
        AppsTitle = AppsName
    End Sub
    Public Sub Dispose()
        Finalize()
    End Sub
    '	Purpose:  	Set or retrieve system messages.
    Public Property Message() As String
        Get
            Return cls_Msg
        End Get
        Set(ByVal Value As String)
            cls_Msg = Value
        End Set
    End Property
    '	Purpose: 	Sets the tracking attempts for a user before timeout.
    '	Values:		Number of attempts before timeout
    Public Property Attempts() As Int32
        Get
            Return iAttempt
        End Get
        Set(ByVal Value As Int32)
            iAttempt = Value
        End Set
    End Property
#End Region

#Region "Connection Setup"
    '   Purpose:    Sets up the application connection string
    '   Link:       DBConnection(Name, password)
    '   Values:     Server/Database/UserName/Password in encrypted mode.
    Public Property ConnectionString() As String
        Get
            Return cnn
        End Get
        Set(ByVal Value As String)
            cnn = Value
        End Set
    End Property
    '	Purpose:	Check to see if the server setup is correct
    '	Usage:	    Check_Connectivity()
    Public ReadOnly Property Check_Connectivity As Boolean
        Get
            Return Check_Connection()
        End Get
    End Property
#End Region


#Region "WMS Login Procedures"
    ''' <summary>
    ''' Calls about_system with no parameters and dispatches each row on its upper-cased cfg_code.
    ''' If the reader is Nothing, Exit Function returns False, and the Finally block still closes
    ''' the connection.
    ''' </summary>
    Private Function Check_Connection() As Boolean
        Dim dbCnn As OdbcConnection = OpenConnection(cnn)
        Dim dbComm As OdbcDataReader
        Dim sParm(-1) As sp_Parms
        Dim sVal As String = ""
        Dim sdesc As String = ""
        Try
            dbComm = DBQuery(dbCnn, "about_system ", sParm, CommandType.StoredProcedure) '.so_cfg_about_system
            If dbComm Is Nothing Then : Exit Function : End If
            While (dbComm.Read)
                With dbComm
                    ' sVal takes the description column and sdesc takes the value column, and the
                    ' cases below use them in that sense.
                    sVal = FieldToString(.Item("cfg_description"))
                    sdesc = FieldToString(.Item("cfg_value"))
                    ' Example: a row with code "registration" and value "X1" matches REGISTRATION,
                    ' so the description becomes Registration_Code and "X1" becomes
                    ' Activation_Code. Later rows overwrite earlier ones, so both "# LICENSED
                    ' USERS" and "AUTHORISATION" set Licensed_Users, and whichever comes later
                    ' wins.
                    Select Case CStr(.Item("cfg_code")).ToUpper
                        Case "DEFAULT LANGUAGE" : User.Language = sVal
                        Case "REGISTRATION" : License.Registration_Code = sVal : License.Activation_Code = sdesc
                        Case "ACTIVATION CODE" : License.Activation_Code = FieldToString(sVal)
                        Case "DATE INSTALLED" : If IsDate(sVal) Then : License.Date_Activated = CDate(sVal) : End If
                        ' CInt and CType throw on text they cannot convert; the Catch then returns
                        ' False, but any properties already assigned from earlier rows keep their
                        ' values.
                        Case "# LICENSED USERS" : License.Licensed_Users = CInt(sVal)
                        Case "COMPANY" : Connection.ReportHeader = sVal : Company.CompanyName = sVal
                        Case "REPORT FOOTER" : Connection.ReportTrailer = sVal
                        Case "PRODUCT CFG" : Connection.Product_Length = CInt(sdesc)
                        Case "INACTIVITY TIMEOUT" : Connection.System_Timeout = CInt(sVal)
                        Case "AUTHORISATION" : Connection.Authorisation = CType(sVal, Authorisation_Level) : License.Licensed_Users = CInt(sdesc)
                        Case "ADDRESS" : Company.CompanyAddress.Block_No = sVal : Company.CompanyAddress.Street = sdesc
                        Case "BUILDING" : Company.CompanyAddress.Unit_No = FieldToString(sVal)
                        Case "ZIP CODE" : Company.CompanyAddress.Building = sVal : Company.CompanyAddress.Zip_Code = sdesc
                    End Select
                End With
            End While
            ' Set only after the loop, so the address text reflects every ADDRESS, BUILDING and
            ' ZIP CODE row read.
            Connection.About = Company.CompanyAddress.Address
            dbComm.Close()
            Return True
        Catch ex As Exception
            Return False
        Finally
            If Not dbCnn Is Nothing Then
                dbCnn.Close()
                dbCnn.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns User.AccessGranted on success, returns False without throwing when the query gives
    ''' no reader, and throws ConfigurationErrorsException when the status is below SQL_Success or
    ''' no row comes back.
    ''' </summary>
    Public Function SignOn(ByVal sUser As String, ByVal sPswd As String) As Boolean
        Const SQL_NEED_CHANGE As Integer = 1

        Dim dbProfile As String = ""
        Dim sPSwdRq As String = ""
        Dim iStatus As Integer = SQL_Failure
        Dim sMsg As String = ""
        Dim dbCnn As OdbcConnection
        Dim dbComm As OdbcDataReader
        Dim sp As sp_Parms()
        ' The configured algorithm decides both whether the password is checked locally and how
        ' the stored profile value is built.
        Dim Algo As EncryptLib.Cipher.Algorithm = Encryption_Algorithm()
        Dim Cpt As New EncryptLib.Cipher(Algo)

        'Check for the integrity of the password
        If Algo <> EncryptLib.Cipher.Algorithm.des_Cysazo Then
            If Cpt.Check_Password(sUser, sPswd) <> EncryptLib.Cipher.PasswordErrorNum.NoError Then
                Throw New System.Configuration.ConfigurationErrorsException(Cpt.Pswd_ErrorMsg)
            End If
        End If
        ' With a hash algorithm, the profile is a checksum over the trimmed user and password
        ' joined together, so user " bob" with password "x " hashes "bobx". Other algorithms
        ' encrypt the untrimmed values.
        If Algo = EncryptLib.Cipher.Algorithm.MD5_Encryption _
        Or Algo = EncryptLib.Cipher.Algorithm.SHA1_Encryption _
        Or Algo = EncryptLib.Cipher.Algorithm.SHA256_Encryption _
        Or Algo = EncryptLib.Cipher.Algorithm.SHA384_Encryption _
        Or Algo = EncryptLib.Cipher.Algorithm.SHA512_Encryption Then
            dbProfile = Cpt.ChkSum(sUser.Trim & sPswd.Trim)
        Else : dbProfile = Cpt.Encrypt(sUser, sPswd)
        End If
        dbCnn = OpenConnection(cnn)
        Connection.Database = dbCnn.Database
        ' The profile is upper-cased before it is sent, so the stored value is compared in upper
        ' case; the sizes 50 and 256 set the parameter lengths.
        sp = New sp_Parms() {New sp_Parms(sUser, 50), _
                                New sp_Parms(dbProfile.ToUpper, 256)}

        dbComm = DBQuery(dbCnn, "rf3_check_user_password ", sp, CommandType.StoredProcedure) '.so_rf3_check_user_password()
        ' This exit returns the default False and leaves User unchanged.
        If dbComm Is Nothing Then
            dbCnn.Close()
            dbCnn.Dispose()
            Exit Function
        End If
        ' Only the first row is read. With no rows, the credentials are cleared and iStatus stays
        ' SQL_Failure, so the later branch throws.
        If dbComm.HasRows Then
            dbComm.Read()
            iStatus = FieldToInteger(dbComm("sqlstatus"))
            cls_Msg = FieldToString(dbComm("sqlmsg"))
            If iStatus >= SQL_Success Then
                User.UserID = sUser
                User.UserPswd = Encrypt(sPswd, False)
                ' On the SQL_Defaults status, AccessGranted is not set to True and cnn is not
                ' switched here; SetUp_Administrators replaces cnn further down instead.
                If iStatus <> SQL_Defaults Then
                    'Authenticated User, read the user setup
                    sPSwdRq = "<DB_PASSWORD>"
                    Connection.DBPswd = Encrypt(sPSwdRq, False)
                    ' From here on, Read_User_Defaults and every later query run under the
                    ' "Database UID" account rather than the login account.
                    cnn = DBConnection(System.Configuration.ConfigurationManager.AppSettings("Database UID"), Connection.DBPswd)
                    User.AccessGranted = True
                End If
            End If
        Else
            User.UserID = ""
            User.UserPswd = ""
            iAttempt += 1
            User.AccessGranted = False
        End If
        dbComm.Close()
        If Not dbCnn Is Nothing Then
            dbCnn.Close()
            dbCnn.Dispose()
        End If
        'Check if it is the first time application
        If iStatus = SQL_Defaults Then : SetUp_Administrators(sUser, sPswd) : End If

        'Preset Connection and User Properties
        If iStatus >= SQL_Success Then
            Call Read_User_Defaults(sUser)
            Connection.DBUser = System.Configuration.ConfigurationManager.AppSettings("Database UID")
            Connection.ServerName = System.Configuration.ConfigurationManager.AppSettings("Login DSN")
            ' Reached only with a status at or above SQL_Success; a status of exactly 1 also flags
            ' that the password must be renewed.
            If iStatus = SQL_NEED_CHANGE Then : User.RenewPswd = True : End If
        Else
            User.AccessGranted = False
            ' An empty message gives a generic error; otherwise the database text is thrown with
            ' its double quotes removed, so "Locked" arrives without them.
            If cls_Msg = "" Then
                Throw New System.Configuration.ConfigurationErrorsException("Invalid Login/Password")
            Else
                cls_Msg = Replace(cls_Msg, Chr(34), "")
                Throw New System.Configuration.ConfigurationErrorsException(cls_Msg)
            End If
        End If
        Return User.AccessGranted
    End Function
    '	Purpose:	Signs out the user via the SP logout_system
    '	Usage:	    System_Logout()
    '	Values:		True/False
    Public Function System_Logout() As Boolean
        User.AccessGranted = False
        If User.UserID.Length > 0 Then
            Dim cnn As OdbcConnection = OpenConnection(Me.cnn)
            Dim dbReader As OdbcDataReader
            Try
                Dim sp() As sp_Parms = {New sp_Parms(User.UserID.ToString(), 50)}
                dbReader = DBQuery(cnn, "logout_system", sp, CommandType.StoredProcedure) ' .so_cfg_logout_system()
                If dbReader Is Nothing Then : Return False : End If
                Return True
            Catch ex As Exception
                Return False
            Finally
                If Not dbReader Is Nothing Then
                    dbReader.Close()
                End If
                If Not cnn Is Nothing Then
                    cnn.Close()
                    cnn.Dispose()
                End If
            End Try
        End If
        Return True
    End Function

    ''' <summary>
    ''' Loads the first profile row for the user and returns True only when a row is read; SignOn
    ''' ignores this result.
    ''' </summary>
    Private Function Read_User_Defaults(ByVal sUser As String) As Boolean
        Dim cnn As OdbcConnection = OpenConnection(Me.cnn)
        Dim sp() As sp_Parms
        Read_User_Defaults = False
        sp = New sp_Parms() {New sp_Parms(sUser, 50)}

        Dim dbReader As OdbcDataReader = DBQuery(cnn, "get_user_profile ", sp, CommandType.StoredProcedure) '.so_get_user_profile
        If Not dbReader Is Nothing Then
            If dbReader.HasRows Then
                dbReader.Read()
                User.UserID = sUser : User.UserName = FieldToString(dbReader("UserName"))
                User.UserGroup = FieldToString(dbReader("User_Group"))
                ' "/" is floating-point division, so an Access_Lvl of 30 gives 3 and 35 gives 3.5
                ' before it is assigned to UserAccess.
                User.UserAccess = FieldToInteger(dbReader("Access_Lvl")) / 10
                ' This fixed value is set for every user, whatever the row holds.
                User.UserPrivilege = "SUDPEA"
                ' UserName and UserGroup are read a second time here, and these later reads are
                ' the ones that remain.
                User.UserName = FieldToString(dbReader("username"))
                User.UserGroup = FieldToString(dbReader("User_Group"))
                User.GroupName = FieldToString(dbReader("group_name"))
                User.Language = FieldToString(dbReader("Language"))
                User.Warehouse = FieldToString(dbReader("Warehouse"))
                User.DateFormat = FieldToString(dbReader("date_format"))
                Read_User_Defaults = True
            End If
            dbReader.Close()
        End If
        If Not cnn Is Nothing Then
            cnn.Close()
            cnn.Dispose()
        End If
    End Function
    ''' <summary>
    ''' Returns the "required" column from check_dbo_pswd_change, or an empty string when there is
    ''' no reader or no row.
    ''' </summary>
    Private Function DBPswd_Change_Method() As String
        Dim cnn As OdbcConnection = OpenConnection(Me.cnn)
        Dim dbReader As OdbcDataReader
        Dim sp() As sp_Parms = {}
        Dim sVal As String = ""
        Dim iVal As Int32 = -1

        dbReader = DBQuery(cnn, "check_dbo_pswd_change ", sp, CommandType.StoredProcedure) ' .so_check_dbo_pswd_change ()
        If Not dbReader Is Nothing Then
            If dbReader.HasRows Then
                dbReader.Read()
                sVal = FieldToString(dbReader("required"))
            End If
            dbReader.Close()
        End If
        If Not cnn Is Nothing Then
            cnn.Close()
            cnn.Dispose()
        End If
        Return sVal
    End Function

    Private Function Check_User_CurrentPswd(ByVal sUser As String, ByVal sPswd As String) As String
        Return ""
    End Function
    '  Set up application and user administrator and server default password
    '  Before implementing the various system maintenace routines.
    Private Sub SetUp_Administrators(ByVal sUser As String, ByVal sPswd As String)
        Dim cpt As New EncryptLib.Cipher
        Dim KpwdChk As EncryptLib.Cipher.Checksum_Algorithm = EncryptLib.Cipher.Checksum_Algorithm.SHA256
        Dim bkUsr As String = String.Format("{0}_BKP", sUser.Trim)
        Dim bkPwd As String = ""

        'Change server/database password with the server default password, encrypted under ProductName
        bkPwd = System.Configuration.ConfigurationManager.AppSettings("Server Default PWD")
        cnn = DBConnection(System.Configuration.ConfigurationManager.AppSettings("Database UID"), bkPwd)
        Dim dbCnn As OdbcConnection = OpenConnection(cnn)
        Try
            ' bkPwd is reused: it first held the setting, and now holds the password encrypted
            ' with itself as the key. It is sent for both IDs and stored in DBPswd on success.
            bkPwd = cpt.Encrypt(sPswd, sPswd)
            ' The seven parameters follow the procedure's positional order: user, SHA256 checksum
            ' of user and password, encrypted password, then the same three for the backup ID, and
            ' finally the fixed creator tag.
            Dim dbCmd As sp_Parms() = New sp_Parms() {New sp_Parms(sUser, 50), _
                                                        New sp_Parms(cpt.ChkSum(KpwdChk, sUser.Trim & sPswd.Trim), 256), _
                                                        New sp_Parms(bkPwd, 256), _
                                                        New sp_Parms(bkUsr, 50), _
                                                        New sp_Parms(cpt.ChkSum(KpwdChk, bkUsr.Trim & sPswd.Trim), 256), _
                                                        New sp_Parms(bkPwd, 256), _
                                                        New sp_Parms("{SYSTEM}", 50)}

            Dim dbReader As OdbcDataReader = DBQuery(dbCnn, "default_administrators", dbCmd, CommandType.StoredProcedure)
            If Not dbReader Is Nothing Then
                If dbReader.HasRows Then
                    dbReader.Read()
                    ' Only a status equal to SQL_Success sets the congratulation message and
                    ' DBPswd. Exceptions are swallowed, and cnn stays switched to the
                    ' default-password account either way.
                    If FieldToInteger(dbReader("sqlstatus")) = SQL_Success Then
                        cls_Msg = String.Concat("CONGRATULATIONS", vbCrLf, vbCrLf, _
                                                "You have successfully initialised the system.", vbCrLf, _
                                                "Your ID has been granted FULL ACCESS to the application.", vbCrLf, _
                                                "A secondary User ID [", bkUsr, "] with your password has been created for admin purpose.", vbCrLf, vbCrLf, _
                                                "Please logout and re-login to activate the IDs.")
                        Connection.DBPswd = bkPwd
                    End If
                End If
                dbReader.Close()
            End If
        Catch ex As Exception
        Finally
            If Not dbCnn Is Nothing Then
                dbCnn.Close()
                dbCnn.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Decrypts the server_pswd column using the current UserID as the key; it returns Nothing when
    ''' there is no reader, no row or an exception.
    ''' </summary>
    Private Function Get_Server_Pswd() As String
        Dim cnn As OdbcConnection = OpenConnection(Me.cnn)
        Dim dbReader As OdbcDataReader
        Dim Cypher As New EncryptLib.Cipher
        Dim sID As String = User.UserID

        Try
            Dim sp() As sp_Parms = {New sp_Parms(sID, 50)}

            dbReader = DBQuery(cnn, "get_server_pswd", sp, CommandType.StoredProcedure) '.sp_get_server_pswd
            If Not dbReader Is Nothing Then
                If dbReader.HasRows Then
                    dbReader.Read()
                    Get_Server_Pswd = Cypher.Decrypt(sID, FieldToString(dbReader("server_pswd")))
                End If
                dbReader.Close()
            End If
        Catch ex As Exception
        Finally
            If Not cnn Is Nothing Then
                cnn.Close()
                cnn.Dispose()
            End If
        End Try
    End Function

    'When user chooses to configure DBO password to encrypted mode.
    Private Function Change_DBO_Password(ByVal sNewPswd As String) As Boolean
        Dim cnn As OdbcConnection = OpenConnection(Me.cnn)
        Dim dbReader As OdbcDataReader
        Dim Crypt As New EncryptLib.Cipher
        ' The stored database password is decrypted with AppsTitle as the key, so DBPswd must have
        ' been encrypted under the same title.
        Dim sCurPswd As String = Crypt.Decrypt(AppsTitle, Connection.DBPswd)

        Try
            Dim sp() As sp_Parms = {New sp_Parms(sCurPswd, 50), _
                                    New sp_Parms(sNewPswd, 50)}

            ' sp_password receives the current and new passwords; DBPswd and cnn are updated only
            ' after this call returns.
            dbReader = DBQuery(cnn, "sp_password ", sp, CommandType.StoredProcedure) '.sp_password
            dbReader.Close()
            Connection.DBPswd = Crypt.Encrypt(AppsTitle, sNewPswd)
            Me.cnn = DBConnection(System.Configuration.ConfigurationManager.AppSettings("Database UID"), Connection.DBPswd)
        Catch ex As Exception
            ' Any failure is rethrown with a fixed prefix, and DBPswd and cnn keep their old
            ' values if the failure happened before they were reassigned.
            Throw New Exception("Failed to change Server Password " & vbCrLf & ex.Message)
        Finally
            If Not cnn Is Nothing Then
                cnn.Close()
                cnn.Dispose()
            End If
        End Try
        Return True
    End Function
#End Region

End Class
End Namespace
