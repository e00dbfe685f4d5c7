' Declares three enums for user access levels, authorisation requirements and privileges, each
' numbered from 0 in declared order.
Imports System.Web.HttpContext

Namespace UserProfile
    ''' <summary>
    ''' Guests is 0 and SuperUsers is 5, so a higher value comes later in this list.
    ''' </summary>
    Public Enum AccessLevel
        Guests
        End_Users
        Co_Ordinators
        Supervisors
        Administrators
        SuperUsers
    End Enum

    Public Enum Authorisation_Level
        Not_Required
        Authorisation_Required
        Confirmation_Required
    End Enum

    Public Enum Privileges
        Query_Only
        Add_Update
        Delete
        Print_Reports
        Email_Export
        Authorise
    End Enum

End Namespace
