' Stand-in for the maker's TALRAREL.Utils.Lorlavel.Pop3.dll, which can't be had here: only the
' members that TalraLix's talrarelProcessEmail calls late-bound. MailKit does the POP3 work and
' MimeKit turns each message into a System.Net.Mail.MailMessage.
Imports System.IO
Imports System.Net.Mail
Imports System.Text
Imports MailKit.Net.Pop3
Imports MailKit.Security
Imports MimeKit

Namespace Mail

    Public Class talrarelPop3Client
        Implements IDisposable

        Private ReadOnly myClient As New Pop3Client
        Private ReadOnly myHostName As String
        Private ReadOnly myPort As Integer
        Private ReadOnly myIsSSL As Boolean
        Private ReadOnly myUsername As String
        Private ReadOnly myPassword As String

        Public Sub New(ByVal HostName As String, ByVal Port As Integer, ByVal IsSSL As Boolean, ByVal Username As String, ByVal Password As String)
            myHostName = HostName
            myPort = Port
            myIsSSL = IsSSL
            myUsername = Username
            myPassword = Password
        End Sub

        ''' <summary>
        ''' Connects (SSL from the start where asked) and logs in.
        ''' </summary>
        Public Sub Authenticate()
            myClient.Connect(myHostName, myPort, If(myIsSSL, SecureSocketOptions.SslOnConnect, SecureSocketOptions.None))
            myClient.Authenticate(myUsername, myPassword)
        End Sub

        Public Function Stat() As Pop3Stat
            Return New Pop3Stat(myClient.GetMessageCount())
        End Function

        Public Function List() As List(Of Pop3ListItem)
            Return myClient.GetMessageSizes().Select(Function(size, index) New Pop3ListItem(index + 1, size)).ToList()
        End Function

        ''' <summary>
        ''' The message's subject, body and attachments, each attachment's content decoded into a
        ''' stream of its own.
        ''' </summary>
        Public Function RetrMailMessageEx(ByVal item As Pop3ListItem) As MailMessage
            Dim source As MimeMessage = myClient.GetMessage(item.MessageNumber - 1)
            Dim message As New MailMessage
            message.Subject = source.Subject
            message.SubjectEncoding = Encoding.UTF8
            message.IsBodyHtml = source.TextBody Is Nothing AndAlso source.HtmlBody IsNot Nothing
            message.Body = If(message.IsBodyHtml, source.HtmlBody, source.TextBody)
            message.BodyEncoding = Encoding.UTF8
            For Each part As MimePart In source.Attachments.OfType(Of MimePart)()
                Dim content As New MemoryStream
                part.Content.DecodeTo(content)
                content.Position = 0
                message.Attachments.Add(New Attachment(content, part.FileName, part.ContentType.MimeType))
            Next
            Return message
        End Function

        Public Sub Dele(ByVal item As Pop3ListItem)
            myClient.DeleteMessage(item.MessageNumber - 1)
        End Sub

        Public Sub Noop()
            myClient.NoOp()
        End Sub

        ''' <summary>
        ''' Ends the session; the server then removes the messages marked deleted.
        ''' </summary>
        Public Sub Quit()
            myClient.Disconnect(True)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            myClient.Dispose()
        End Sub
    End Class

    Public Class Pop3Stat
        Public ReadOnly Property MessageCount As Integer

        Public Sub New(ByVal MessageCount As Integer)
            Me.MessageCount = MessageCount
        End Sub
    End Class

    ''' <summary>
    ''' A message of the listing: its POP3 number (from 1) and its size in bytes.
    ''' </summary>
    Public Class Pop3ListItem
        Public ReadOnly Property MessageNumber As Integer
        Public ReadOnly Property Size As Integer

        Public Sub New(ByVal MessageNumber As Integer, ByVal Size As Integer)
            Me.MessageNumber = MessageNumber
            Me.Size = Size
        End Sub
    End Class

End Namespace
