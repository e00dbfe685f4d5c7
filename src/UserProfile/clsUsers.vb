Imports Microsoft.VisualBasic
Namespace UserProfile
Public Class UserInfo
    Public UserID As String = ""
    Public UserPswd As String = ""
    Public UserName As String = ""
    Public UserGroup As String = ""
    Public GroupName As String = ""
    Public DateFormat As String = ""
    Public UserPrivilege As String = "S"
    ''' <summary>
    ''' New users start at the Guests access level with AccessGranted False.
    ''' </summary>
    Public UserAccess As AccessLevel = AccessLevel.Guests
    Public Language As String = "CysaZo"
    Public Warehouse As String = ""
    Public RenewPswd As Boolean = False
    Public AccessGranted As Boolean = False
End Class
Public Class LicenseInfo
    Public Registration_Code As String = ""
    Public Activation_Code As String = ""
    ''' <summary>
    ''' Set when the object is created, so an unsaved license holds its creation time.
    ''' </summary>
    Public Date_Activated As Date = Now
    Public Licensed_Users As Integer = 2
End Class


''' <summary>
''' Inherits address fields and also holds a separate CompanyAddress, so a company carries two
''' independent address sets; Address reads only the inherited ones.
''' </summary>
Public Class CompanyInfo
    Inherits AddressInfo
    Public CompanyName As String = ""
    Public CompanyAddress As New AddressInfo
End Class
Public Class AddressInfo
    Public Block_No As String = ""
    Public Street As String = ""
    Public Unit_No As String = ""
    Public Building As String = ""
    Public Zip_Code As String = ""
    Public Country As String = ""
    ''' <summary>
    ''' Joins three lines with CRLF, for example Block_No "10", Street "Main Rd" gives "10 Main Rd";
    ''' all-empty fields still yield " " per line. No field may be Nothing, since ToString is called
    ''' on each.
    ''' </summary>
    Public ReadOnly Property Address() As String
        Get
            Dim _Address_Line_1 As String = ""
            Dim _Address_Line_2 As String = ""
            Dim _Address_Line_3 As String = ""
            _Address_Line_1 = _Address_Line_1 & Block_No.ToString & " " & Street.ToString
            _Address_Line_2 = _Address_Line_2 & Unit_No.ToString & " " & Building.ToString
            ' Country precedes Zip_Code on this line.
            _Address_Line_3 = _Address_Line_3 & Country.ToString & " " & Zip_Code.ToString
            Return _Address_Line_1 & vbCrLf & _Address_Line_2 & vbCrLf & _Address_Line_3
        End Get
    End Property

End Class

End Namespace
