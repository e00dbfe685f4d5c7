' Stand-in for the maker's EncryptLib library, which no registry serves. It holds only the members
' WMSPDA calls and does the work with System.Security.Cryptography. CrystalDES and CustomCrystal
' are the maker's own ciphers: this stand-in uses plain DES for both.
Imports System.Security.Cryptography
Imports System.Text

Public Class Cipher

    Public Enum Algorithm
        DES = 0
        RC2 = 1
        Rijndael = 2
        TripleDES = 3
        CrystalDES = 4
        CustomCrystal = 5
        MD5 = 6
        SHA1 = 7
        SHA256 = 8
        SHA384 = 9
        SHA512 = 10
        des_Algorithm = DES
        RCrpt2 = RC2
        Default_Algorithm = Rijndael
        des_Triple = TripleDES
        des_Cysazo = CrystalDES
        des_Custom = CustomCrystal
        MD5_Encryption = MD5
        SHA1_Encryption = SHA1
        SHA256_Encryption = SHA256
        SHA384_Encryption = SHA384
        SHA512_Encryption = SHA512
    End Enum

    Public Enum Checksum_Algorithm
        MD5
        SHA1
        SHA256
        SHA384
        SHA512
    End Enum

    Public Enum PasswordErrorNum
        NoError = 0
        iPOK = 1
        NoUserID = 2
        NoPassword = 3
        NoAuthoriser = 4
        MakerIsAuthoriser = 5
        ConfirmMismatch = 6
    End Enum

    Private ReadOnly mAlgorithm As Algorithm
    Private mErrorMsg As String = ""

    Public Sub New()
        Me.New(Algorithm.Rijndael)
    End Sub

    Public Sub New(ByVal Algo As Algorithm)
        mAlgorithm = Algo
    End Sub

    Public ReadOnly Property Pswd_ErrorMsg As String
        Get
            Return mErrorMsg
        End Get
    End Property

    ''' <summary>Encrypts Data under a cipher key derived from Key; the result is Base64 text.</summary>
    Public Function Encrypt(ByVal Key As String, ByVal Data As String) As String
        Using alg As SymmetricAlgorithm = CreateAlgorithm(Key)
            Dim plain As Byte() = Encoding.UTF8.GetBytes(Data)
            Return Convert.ToBase64String(alg.CreateEncryptor().TransformFinalBlock(plain, 0, plain.Length))
        End Using
    End Function

    ''' <summary>Reverses Encrypt; a key other than the one used to encrypt throws or gives other text.</summary>
    Public Function Decrypt(ByVal Key As String, ByVal Data As String) As String
        Using alg As SymmetricAlgorithm = CreateAlgorithm(Key)
            Dim crypted As Byte() = Convert.FromBase64String(Data)
            Return Encoding.UTF8.GetString(alg.CreateDecryptor().TransformFinalBlock(crypted, 0, crypted.Length))
        End Using
    End Function

    ''' <summary>Hex digest of Data with the instance's hash (SHA256 for a cipher algorithm).</summary>
    Public Function ChkSum(ByVal Data As String) As String
        Select Case mAlgorithm
            Case Algorithm.MD5 : Return ChkSum(Checksum_Algorithm.MD5, Data)
            Case Algorithm.SHA1 : Return ChkSum(Checksum_Algorithm.SHA1, Data)
            Case Algorithm.SHA384 : Return ChkSum(Checksum_Algorithm.SHA384, Data)
            Case Algorithm.SHA512 : Return ChkSum(Checksum_Algorithm.SHA512, Data)
            Case Else : Return ChkSum(Checksum_Algorithm.SHA256, Data)
        End Select
    End Function

    Public Function ChkSum(ByVal Algo As Checksum_Algorithm, ByVal Data As String) As String
        Using hash As HashAlgorithm = HashAlgorithm.Create(Algo.ToString())
            Dim digest As New StringBuilder()
            For Each b As Byte In hash.ComputeHash(Encoding.UTF8.GetBytes(Data))
                digest.Append(b.ToString("X2"))
            Next
            Return digest.ToString()
        End Using
    End Function

    ''' <summary>Sign-on check: both the user ID and the password must be given.</summary>
    Public Function Check_Password(ByVal UserID As String, ByVal Pswd As String) As PasswordErrorNum
        If String.IsNullOrEmpty(UserID) Then Return Fail(PasswordErrorNum.NoUserID, "User ID is required.")
        If String.IsNullOrEmpty(Pswd) Then Return Fail(PasswordErrorNum.NoPassword, "Password is required.")
        Return PasswordErrorNum.NoError
    End Function

    ''' <summary>Authorisation check: an authoriser other than the maker, whose password matches its confirmation.</summary>
    Public Function Check_Password(ByVal Maker As String, ByVal Authoriser As String, ByVal AuthPswd As String, ByVal CfmPswd As String) As PasswordErrorNum
        If String.IsNullOrEmpty(Authoriser) Then Return Fail(PasswordErrorNum.NoAuthoriser, "Authoriser is required.")
        If String.Equals(Authoriser, Maker, StringComparison.OrdinalIgnoreCase) Then
            Return Fail(PasswordErrorNum.MakerIsAuthoriser, "The maker cannot authorise his own entry.")
        End If
        If String.IsNullOrEmpty(AuthPswd) Then Return Fail(PasswordErrorNum.NoPassword, "Password is required.")
        If AuthPswd <> CfmPswd Then Return Fail(PasswordErrorNum.ConfirmMismatch, "Password and confirmation differ.")
        Return PasswordErrorNum.iPOK
    End Function

    Private Function Fail(ByVal Err As PasswordErrorNum, ByVal Msg As String) As PasswordErrorNum
        mErrorMsg = Msg
        Return Err
    End Function

    ' The key and IV both come from the key text, so the same key and data always give the same
    ' text, as SignOn's stored profile needs.
    Private Function CreateAlgorithm(ByVal Key As String) As SymmetricAlgorithm
        Dim alg As SymmetricAlgorithm
        Select Case mAlgorithm
            Case Algorithm.DES, Algorithm.CrystalDES, Algorithm.CustomCrystal : alg = DES.Create()
            Case Algorithm.RC2 : alg = RC2.Create()
            Case Algorithm.TripleDES : alg = TripleDES.Create()
            Case Else : alg = Rijndael.Create()
        End Select
        Dim material As Byte() = New Rfc2898DeriveBytes(Key, Encoding.UTF8.GetBytes("EncryptLib"), 1000).GetBytes(64)
        alg.Key = SubBytes(material, 0, alg.KeySize \ 8)
        alg.IV = SubBytes(material, 32, alg.BlockSize \ 8)
        Return alg
    End Function

    Private Shared Function SubBytes(ByVal Source As Byte(), ByVal Start As Integer, ByVal Count As Integer) As Byte()
        Dim part(Count - 1) As Byte
        Array.Copy(Source, Start, part, 0, Count)
        Return part
    End Function
End Class
