''' <summary>Puts in and reads back test rows with the mariadb client, as the local root account.</summary>
Public Module Db
    Public Function Sql(ByVal statements As String) As String
        Dim info As New ProcessStartInfo("mariadb", "-N -B wmspda") With {
            .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True, .UseShellExecute = False}
        Using client As Process = Process.Start(info)
            client.StandardInput.Write(statements)
            client.StandardInput.Close()
            Dim output As String = client.StandardOutput.ReadToEnd()
            Dim errors As String = client.StandardError.ReadToEnd()
            client.WaitForExit()
            If client.ExitCode <> 0 Then Throw New InvalidOperationException(errors)
            Return output.Trim()
        End Using
    End Function

    ''' <summary>A signed-on user TUSER (password secret, date format yyyy-MM-dd) linked to client TCL.</summary>
    Public Sub AddTestUser()
        Sql("DELETE FROM users WHERE user_id = 'TUSER'; DELETE FROM user_clients WHERE user_id = 'TUSER';" &
            "REPLACE INTO user_groups VALUES ('TGRP', 'Test Group', 50);" &
            "INSERT INTO users (user_id, profile, username, user_group, warehouse, date_format) VALUES " &
            "('TUSER', UPPER(SHA2(CONCAT('TUSER', 'secret'), 256)), 'Test User', 'TGRP', 'WH1', 'yyyy-MM-dd');" &
            "REPLACE INTO clients VALUES ('TCL', 'Test Client Ltd');" &
            "INSERT INTO user_clients VALUES ('TUSER', 'TCL');")
    End Sub
End Module
