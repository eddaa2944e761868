' Holds one user account's identity, names, enabled flag and timestamps as plain auto-implemented
' properties, with no logic or validation.
Imports System
Namespace EntityObjects
    Public Class CLS_ADUser_Info
        Property Enabled As Boolean
        Property Guid As Guid
        Property SamAccountName As String
        Property UserPrincipalName As String
        Property Name As String
        Property GivenName As String
        Property Surname As String
        Property DisplayName As String
        Property Description As String
        ''' <summary>
        ''' Unassigned Date properties stay at Date.MinValue, so an unset LastLogon looks like one
        ''' explicitly set to that value.
        ''' </summary>
        Property WhenCreated As Date
        Property WhenChanged As Date
        Property LastLogon As Date
    End Class
End Namespace
