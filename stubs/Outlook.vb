' Stand-in for Outlook, reached through COM on Windows and not to be had here. Send hands the mail
' on to System.Net.Mail, which drops it as one .eml file into the pickup folder Outbox beside the
' program.
Imports System.IO
Imports System.Net.Mail

Namespace Global.Microsoft.Office.Interop.Outlook

    Public Enum OlItemType
        olMailItem
    End Enum

    Public Enum OlDefaultFolders
        olFolderOutbox
    End Enum

    Public Class Application
        Public Function GetNamespace(ByVal type As String) As [NameSpace]
            Return New [NameSpace]
        End Function

        Public Function CreateItem(ByVal itemType As OlItemType) As Object
            Return New MailItem
        End Function
    End Class

    Public Class [NameSpace]
        Public Function GetDefaultFolder(ByVal folder As OlDefaultFolders) As MAPIFolder
            Return New MAPIFolder
        End Function
    End Class

    Public Class MAPIFolder
    End Class

    Public Class MailItem
        Public ReadOnly Property Recipients As New List(Of String)
        Public ReadOnly Property Attachments As New List(Of String)
        Public Property Subject As String
        Public Property HTMLBody As String

        Public Sub Send()
            Dim outbox As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Outbox")
            Directory.CreateDirectory(outbox)
            ' The sender is always the user name at localhost, whereas Outlook sends from the
            ' account of its profile, and nothing leaves the machine.
            Using message As New MailMessage With {.From = New MailAddress(Environment.UserName & "@localhost"), .Subject = Subject, .Body = HTMLBody, .IsBodyHtml = True}
                For Each recipient In Recipients
                    message.To.Add(recipient)
                Next
                For Each file In Attachments
                    message.Attachments.Add(New Attachment(file))
                Next
                Dim smtp As New SmtpClient With {.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory, .PickupDirectoryLocation = outbox}
                smtp.Send(message)
            End Using
        End Sub
    End Class
End Namespace
