' Holds a user profile's database connection settings, report and file locations, and numeric
' limits as public fields. The connection fields start empty. The location and report text fields
' are read from the application's appSettings when an instance is created.
Imports System.Configuration

Namespace UserProfile
    Public Class DatabaseInfo
        Public ServerName As String = ""
        Public Database As String = ""
        Public DBUser As String = ""
        Public DBPswd As String = ""
        Public ChangeDBPswd As String = "NS"
        Public About As String = ""
        ''' <summary>
        ''' AppSettings returns Nothing for a key that is absent, so any of these seven fields can
        ''' be Nothing rather than an empty string. They are read once, at construction, so later
        ''' changes to the configuration do not reach an existing instance.
        ''' </summary>
        Public ReportHeader As String = ConfigurationManager.AppSettings.Item("Company")
        Public ReportTrailer As String = ConfigurationManager.AppSettings.Item("Copyright")
        Public ReportPath As String = ConfigurationManager.AppSettings.Item("Reports")
        Public ErrorPath As String = ConfigurationManager.AppSettings.Item("Errors")
        Public ImagePath As String = ConfigurationManager.AppSettings.Item("Images")
        Public DataPath As String = ConfigurationManager.AppSettings.Item("Data")
        Public ExePath As String = ConfigurationManager.AppSettings.Item("Executable")
        Public Authorisation As Authorisation_Level = Authorisation_Level.Authorisation_Required
        ''' <summary>
        ''' These limits and the complexity flag are fixed defaults; nothing here reads them from
        ''' configuration.
        ''' </summary>
        Public Product_Length As Integer = 30
        Public System_Timeout As Integer = 15
        Public Pswd_Length As Integer = 8
        Public ID_Length As Integer = 8
        Public Pswd_Complexity As Boolean = False


    End Class
End Namespace
