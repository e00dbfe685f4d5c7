''' <summary>
''' Checks an authoriser's credentials for a maker by passing all four values to
''' EncryptLib.Cipher.Check_Password, reporting True only when it returns iPOK and False for any
''' other result.
''' </summary>
Public Class Authorization

    Public Sub Dispose()
        Finalize()
    End Sub

    Public Function Authorised(ByVal Authoriser As String, _
                       ByVal AuthPswd As String, _
                       ByVal CfmPswd As String, _
                       ByVal Maker As String) As Boolean


        Dim Crypt As New EncryptLib.Cipher

        If Crypt.Check_Password(Maker, Authoriser, AuthPswd, CfmPswd) = EncryptLib.Cipher.PasswordErrorNum.iPOK Then
            Return True
        End If

        Return False
    End Function
End Class
