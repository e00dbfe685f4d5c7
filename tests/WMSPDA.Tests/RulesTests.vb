Imports System.Data.Odbc
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The rules of modDBConnection and modPublic that the jobs rest on.</summary>
Public Class RulesTests
    <Fact>
    Public Sub EmptyTextIsSentAsDBNull()
        ' Empty or Nothing becomes DBNull whatever the declared type; other text passes through
        ' unchanged.
        Assert.Equal(DBNull.Value, New sp_Parms("", 50).Parm_Value)
        Assert.Equal(DBNull.Value, New sp_Parms(Nothing, 50, OdbcType.Numeric).Parm_Value)
        Assert.Equal("ABC", New sp_Parms("ABC", 50).Parm_Value)
    End Sub

    <Fact>
    Public Sub NumericKeepsSixDecimalsRounded()
        ' Numeric values are rounded to six decimals, with trailing zeros dropped: 2.0000004
        ' rounds to 2.000000 and is sent as 2.
        Assert.Equal("3.141593", New sp_Parms(3.14159265).Parm_Value)
        Dim parm As New sp_Parms("", 15, OdbcType.Numeric)
        parm.Parm_Value = 2.0000004
        Assert.Equal("2", parm.Parm_Value)
    End Sub

    <Fact>
    Public Sub BooleanIsSentAsYOrN()
        ' Booleans go out as Y or N. FieldToBoolean reads lower-case y as True and DBNull as
        ' False.
        Assert.Equal("Y", New sp_Parms(True).Parm_Value)
        Assert.Equal("N", New sp_Parms(False).Parm_Value)
        Assert.True(FieldToBoolean("y"))
        Assert.False(FieldToBoolean(DBNull.Value))
    End Sub

    <Fact>
    Public Sub EncryptIsReversedByShowUnderProductName()
        ' Encrypt with True reverses Encrypt. Decrypting under another key must not give the text
        ' back.
        Dim hidden As String = Encrypt("Provider=MSDASQL; DSN=WMSPDA")
        Assert.NotEqual("Provider=MSDASQL; DSN=WMSPDA", hidden)
        Assert.Equal("Provider=MSDASQL; DSN=WMSPDA", Encrypt(hidden, True))
        Assert.NotEqual("Provider=MSDASQL; DSN=WMSPDA", Decrypt_Or_Empty("OtherProduct", hidden))
    End Sub

    ''' <summary>
    ''' A wrong key may either throw CryptographicException or yield other text; either counts as
    ''' not recovering the original.
    ''' </summary>
    Private Shared Function Decrypt_Or_Empty(ByVal Key As String, ByVal Data As String) As String
        Try
            Return New EncryptLib.Cipher().Decrypt(Key, Data)
        Catch ex As Security.Cryptography.CryptographicException
            Return ""
        End Try
    End Function

    <Fact>
    Public Sub IsoDateFollowsTheDateFormat()
        ' gDate_Format is shared state, and tests in this assembly run one at a time, so setting
        ' it cannot race another test. With dd/MM/yyyy, 05/03/2024 gives year-month-day without
        ' leading zeros: 2024-3-5.
        gDate_Format = "dd/MM/yyyy"
        Assert.Equal("2024-3-5", Convert_To_ISO_Date("05/03/2024"))
        gDate_Format = "MM-dd-yy"
        ' A two-digit year stays two digits.
        Assert.Equal("24-3-5", Convert_To_ISO_Date("03-05-24"))
        Assert.Equal("", Convert_To_ISO_Date(""))
    End Sub

    <Fact>
    Public Sub WildcardAppendsPercentUnlessPresent()
        ' A percent sign is appended unless the text already holds one; empty text becomes a lone
        ' percent sign.
        Assert.Equal("ABC%", Wildcard("ABC"))
        Assert.Equal("%AB", Wildcard("%AB"))
        Assert.Equal("%", Wildcard(""))
    End Sub
End Class
