' Turns raw database field values into booleans, dates, numbers and strings, falling back to a
' default when a value cannot be converted. It also builds ODBC commands from sp_Parms arrays and
' opens connections from encrypted connection strings. A caller first gets a connection from
' OpenConnection, then passes it with a procedure name and parameters to DBQuery to get a reader.
' Both OpenConnection and DBQuery show failures in a message box and return Nothing, so callers
' must check for Nothing.
Imports System.Data.Odbc

Module modDBConnection
    ''' <summary>
    ''' Only "Y" or "y" gives True. Any other text, or a value CStr cannot convert such as DBNull,
    ''' gives False, which matches the "Y"/"N" values that sp_Parms stores for booleans.
    ''' </summary>
    Function FieldToBoolean(ByVal Field As Object) As Boolean
        Try
            Select Case CStr(Field).ToUpper
                Case "Y"
                    Return True
                Case Else
                    Return False
            End Select
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Formats with the global gDate_Format. DBNull and any value that is not a date give an empty
    ''' string.
    ''' </summary>
    Function FieldToDate(ByVal Field As Object) As String
        Try
            Return CDate(Field).ToString(gDate_Format)
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' "g" is the current culture's short date plus short time pattern.
    ''' </summary>
    Function FieldToDateTime(ByVal Field As Object) As String
        Try
            Return CDate(Field).ToString("g")
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns 0 when the value cannot be converted, so a stored zero and a missing value look the
    ''' same.
    ''' </summary>
    Function FieldToNumber(ByVal Field As Object) As Double
        Try
            Return CDbl(Field)
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' CInt rounds to even, so 2.5 becomes 2. DBNull, text that is not a number, and values that
    ''' overflow all give 0.
    ''' </summary>
    Function FieldToInteger(ByVal Field As Object) As Integer
        Try
            Return CInt(Field)
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Function FieldToBigInt(ByVal Field As Object) As Long
        Try
            Return CLng(Field)
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Function FieldToString(ByVal Field As Object) As String
        Try
            Return CStr(Field)
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Holds one procedure parameter as its ODBC type, its size and a value kept mostly as text,
    ''' with empty input held as DBNull.
    ''' </summary>
    Public Class sp_Parms
        Dim strValue As Object
        Dim iLen As Integer
        Dim objType As OdbcType

        Property Parm_Length() As Integer
            Get
                Return iLen
            End Get
            Set(ByVal Value As Integer)
                iLen = Value
            End Set
        End Property

        Property Parm_Type() As OdbcType
            Get
                Return objType
            End Get
            Set(ByVal Value As OdbcType)
                objType = Value
            End Set
        End Property

        Property Parm_Value() As Object
            Get
                If strValue Is Nothing Then Return DBNull.Value
                Return strValue
            End Get
            Set(ByVal value As Object)
                ' The type is read at the time of assignment, so Parm_Type must be set before
                ' Parm_Value. For example, 3.14159265 under Numeric is stored as "3.141593".
                Try
                    If objType = OdbcType.Numeric Then
                        strValue = Format(value, "#0.######")
                    Else
                        strValue = CStr(value)
                    End If
                Catch ex As Exception
                    ' Any value that cannot be converted is sent as a database null.
                    strValue = DBNull.Value
                End Try
            End Set
        End Property

        Public Sub New(ByVal Value As Boolean)
            If Value Then
                strValue = "Y"
            Else
                strValue = "N"
            End If
            iLen = 30
            objType = OdbcType.NVarChar
        End Sub
        Public Sub New(ByVal Value As DateTime)
            ' "G" is the current culture's short date plus long time pattern.
            If Value.ToString.Length = 0 Then
                strValue = DBNull.Value
            Else
                strValue = Value.ToString("G")
            End If
            iLen = 30
            objType = OdbcType.DateTime
        End Sub
        Public Sub New(ByVal Value As String, ByVal Len As Integer)
            ' Nothing and "" are both stored as DBNull.
            If Value Is Nothing Then Value = ""
            If Value.Length = 0 Then
                strValue = DBNull.Value
            Else
                strValue = Value
            End If
            iLen = Len
            objType = OdbcType.NVarChar
        End Sub
        Public Sub New(ByVal Value As String, ByVal Len As Integer, ByVal Type As OdbcType)
            If Value Is Nothing Then Value = ""
            If Value.Length = 0 Then
                strValue = DBNull.Value
            Else
                strValue = Value
            End If
            iLen = Len
            objType = Type
        End Sub
        Public Sub New(ByVal Value As Long)
            If Value.ToString.Length = 0 Then
                strValue = DBNull.Value
            Else
                strValue = Value.ToString
            End If
            iLen = 30
            objType = OdbcType.Numeric
        End Sub
        Public Sub New(ByVal Value As Double)
            If Value.ToString.Length = 0 Then
                strValue = DBNull.Value
            Else
                ' Rounds to at most six decimal places with no trailing zeros, so 1.0000004
                ' becomes "1".
                strValue = Value.ToString("#0.######")
            End If
            iLen = 30
            objType = OdbcType.Numeric
        End Sub
    End Class

    Function DBCmd(ByVal sqlCmd As String, _
                      ByVal sqlParms() As sp_Parms, _
                      ByVal sqlType As CommandType) As OdbcCommand
        Dim sqlParam As OdbcCommand = New OdbcCommand
        Dim Idx As Integer
        Dim ParmName As String
        Try
            With sqlParam
                .CommandType = sqlType
                .CommandTimeout = 0
                .CommandText = sqlCmd.ToString
                ' An empty array has an upper bound of -1, so the command gets no parameters.
                For Idx = 0 To sqlParms.GetUpperBound(0)
                    ParmName = "@" & CStr(Idx).Trim
                    .Parameters.Add(ParmName, sqlParms(Idx).Parm_Type).Value = sqlParms(Idx).Parm_Value
                Next
                Return sqlParam
            End With
        Catch ex As Exception
            ' Any failure, including a Nothing parameter array, is raised as a
            ' ConfigurationErrorsException that carries the original message.
            Throw New System.Configuration.ConfigurationErrorsException(
                    "Error accessing database" + vbCrLf + ex.Message)
        End Try
    End Function
    Function OpenConnection(ByVal cnn As String) As OdbcConnection
        Dim ConnectionString As String
        Dim conOdbc As New OdbcConnection
        Dim DeCipher As New EncryptLib.Cipher
        Try
            ' cnn is an encrypted connection string that is decrypted with Apps_Name. A
            ' ConnectionTimeout of 0 makes the open wait without limit.
            ConnectionString = DeCipher.Decrypt(Apps_Name, cnn).Trim
            conOdbc.ConnectionString = ConnectionString
            conOdbc.ConnectionTimeout = 0
            conOdbc.Open()
            Return conOdbc
        Catch ex As Exception
            Msgbox("Connection Failed." + vbCrLf + ex.Message)
            Return Nothing
        End Try
    End Function
    Function DBQuery(ByVal oConnect As OdbcConnection, _
                     ByVal sqlCmd As String, _
                     ByVal sqlParms() As sp_Parms, _
                     ByVal sqlType As CommandType) As OdbcDataReader
        Dim Idx As Integer
        Dim sqlParam As OdbcCommand = New OdbcCommand
        Dim sqlParamOut As OdbcParameter
        Dim sqlParamCol As OdbcParameterCollection = sqlParam.Parameters
        Dim ParmMarker As String = ""
        ' A connection that is not open returns Nothing without a message.
        If oConnect.State <> ConnectionState.Open Then Return Nothing

        Try
            With sqlParam
                .CommandTimeout = 0
                .Connection = oConnect
                .CommandType = sqlType
                .CommandText = sqlCmd.ToString
                For Idx = 0 To sqlParms.GetUpperBound(0)
                    ' Builds one comma-separated marker per parameter, so three parameters give
                    ' "?,?,?". ODBC binds these markers by position, so the array order must match
                    ' the procedure's parameter order.
                    ParmMarker &= CStr(IIf(ParmMarker.Length > 0, ",", ""))
                    ParmMarker &= "?"

                    sqlParamOut = New OdbcParameter
                    With sqlParamOut
                        .OdbcType = sqlParms(Idx).Parm_Type
                        .Value = sqlParms(Idx).Parm_Value
                        .Size = sqlParms(Idx).Parm_Length
                    End With
                    sqlParamCol.Add(sqlParamOut)
                Next
                If ParmMarker.Trim.Length > 0 Then
                    ' For example, GetItems with two parameters becomes "{ call GetItems(?,?) } ",
                    ' the ODBC escape syntax for calling a procedure.
                    .CommandText = "{ call " & sqlCmd & "(" & ParmMarker & ") } "
                Else
                    .CommandText = "{ call " & sqlCmd & " } "
                End If
                ' Default behaviour leaves the connection open after the reader is closed.
                Return .ExecuteReader(CommandBehavior.Default)
            End With
        Catch ex As Exception
            ' After showing the error, control falls through to return Nothing.
            Msgbox(Nothing, Nothing, "Error accessing database" + vbCrLf + ex.Message)
        End Try

        Return Nothing
    End Function

End Module
