' Carries everything needed to send one email (server, credentials, recipients, text, format flags
' and attachments) as plain properties with no behavior.
Imports System
Imports System.Collections.Specialized
Namespace EntityObjects
    Public Class CLS_EmailSenderInfo
        Property SmtpServer As String
        Property SmtpPort As Integer
        Property SmtpLogin As String
        Property SmtpPassword As String
        ''' <summary>
        ''' Collection properties start as Nothing, so callers must assign a StringCollection before
        ''' adding entries.
        ''' </summary>
        Property ReceiverList As StringCollection
        Property Sender As String
        Property DisplayName As String
        Property Subject As String
        Property Body As String
        Property HighPriority As Boolean
        Property UseHtml As Boolean
        Property AttachmentList As StringCollection
        Property EnableSSL As Boolean
    End Class
End Namespace
