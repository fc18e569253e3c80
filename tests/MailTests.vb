Imports MimeKit

''' <summary>
''' The tests talk to real servers on this machine: POP3 on localhost:8110 and the SMTP sink on port
''' 8025, and they read the folders named in Machine. The Mail instance serves the count, the
''' single-message reads and the DLL calls.
''' </summary>
Public Class MailTests
    Private ReadOnly Mail As New talrarelProcessEmail

    ''' <summary>
    ''' Each test starts with an empty mailbox and SMTP sink, and the client DLL saved where the
    ''' library loads it.
    ''' </summary>
    Public Sub New()
        ' Both Maildir folders are cleared, new for unread mail and cur for mail already seen,
        ' together with the SMTP sink. Counts and Forwarded then reflect only what the current
        ' test delivers.
        For Each message As String In Directory.GetFiles(Path.Combine(Mailbox, "new")).Concat(Directory.GetFiles(Path.Combine(Mailbox, "cur"))).Concat(Directory.GetFiles(SmtpMailbox))
            File.Delete(message)
        Next
        ' The DLL is written only when it is missing, so most tests leave the file that is already
        ' there.
        If Not Mail.IsPOP3DllExist() Then Mail.SavePOP3Dll(File.OpenRead(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TALRAREL.Utils.Lorlavel.Pop3.dll")))
    End Sub

    <Fact>
    Public Sub GetEmailCount_counts_the_mailbox()
        Deliver("Invoice 1", "a.pdf")
        Deliver("Question")

        Assert.Equal(2, Count())
    End Sub

    <Fact>
    Public Sub ProcessEmailMessages_saves_the_PDFs_forwards_each_message_and_empties_the_mailbox()
        Deliver("Invoice 1", "a.pdf")
        Deliver("Statement", "b.pdf", "c.pdf")

        ' A limit of 10 is above the two messages delivered, so every message is processed.
        Dim folder As String = Processor("backup@example.com").ProcessEmailMessages(10)

        ' Saved names carry a counter in front of the attachment name. Substring(1) drops one
        ' character, which assumes a one-digit counter: for example "2b.pdf" becomes "b.pdf".
        Dim saved As String() = Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f.Substring(1)).ToArray()
        Assert.Equal({"a.pdf", "b.pdf", "c.pdf"}, saved.Select(Function(f) f.Substring(1)))
        ' saved(2) is c.pdf from "Statement". Deliver made its content from the subject and the
        ' attachment name.
        Assert.Equal("%PDF-1.4 Statement c.pdf", File.ReadAllText(Path.Combine(folder, saved(2))))
        ' Sorting by subject puts "Invoice 1" at sent(0).
        Dim sent As List(Of MimeMessage) = Forwarded().OrderBy(Function(m) m.Subject).ToList()
        Assert.Equal({"Invoice 1", "Statement"}, sent.Select(Function(m) m.Subject))
        Assert.All(sent, Sub(m) Assert.Equal("backup@example.com", m.To.ToString()))
        ' The forwarded attachment carries the saved name with its counter prefix, not the
        ' original "a.pdf".
        Assert.Equal({saved(0)}, sent(0).Attachments.Select(Function(a) a.ContentDisposition.FileName))
        Assert.Equal(2, sent(1).Attachments.Count())
        Assert.StartsWith("Body of Statement", sent(1).TextBody)
        Assert.Equal(0, Count())
        ' Forwarding no longer holds the saved PDFs open.
        For Each pdf As String In Directory.GetFiles(folder)
            ' FileShare.None fails while any other handle is still open on the file.
            File.Open(pdf, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Dispose()
        Next
    End Sub

    <Fact>
    Public Sub A_message_that_fails_to_retrieve_stays_on_the_server_and_is_not_forwarded()
        ' The first line has no colon, so the message has no valid header. Its tick-based name
        ' sorts before the next delivery, so this message is first on the server.
        File.WriteAllText(Path.Combine(Mailbox, "new", Date.Now.Ticks & ".eml"), "No header here" & vbCrLf & vbCrLf & "Body" & vbCrLf)
        Deliver("Invoice 1", "a.pdf")

        Processor("backup@example.com").ProcessEmailMessages(10)

        Assert.Equal({"Invoice 1"}, Forwarded().Select(Function(m) m.Subject))
        ' The one message left is the broken one. "Invoice 1" was deleted after it was forwarded.
        Assert.Equal(1, Count())
    End Sub

    <Fact>
    Public Sub GetEmailMessage_returns_the_first_message()
        Deliver("Invoice 1", "a.pdf")
        Deliver("Question")

        ' GetEmailMessage returns Object, so the cast is needed to reach the MailMessage members.
        Dim message As Net.Mail.MailMessage = CType(Mail.GetEmailMessage("localhost", 8110, False, "checks", "checks"), Net.Mail.MailMessage)

        Assert.Equal("Invoice 1", message.Subject)
        Assert.Equal({"a.pdf"}, message.Attachments.Select(Function(a) a.Name))
        ' Both messages are still there, so reading a message does not delete it.
        Assert.Equal(2, Count())
    End Sub

    <Fact>
    Public Sub SavePOP3Dll_puts_the_client_DLL_where_IsPOP3DllExist_finds_it()
        ' The DLL is looked for beside the library's own assembly. Deleting it there makes
        ' IsPOP3DllExist false.
        Dim dll As String = Path.Combine(Path.GetDirectoryName(GetType(talrarelProcessEmail).Assembly.Location), "TALRAREL.Utils.Lorlavel.Pop3.dll")
        File.Delete(dll)
        Assert.False(Mail.IsPOP3DllExist())

        Assert.True(Mail.SavePOP3Dll(File.OpenRead(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TALRAREL.Utils.Lorlavel.Pop3.dll"))))

        Assert.True(Mail.IsPOP3DllExist())
        Assert.Equal(0, Count())
    End Sub

    ''' <summary>
    ''' With a limit of 0, none of the three messages is processed and all three stay. With a limit
    ''' of 2, two are forwarded and one stays.
    ''' </summary>
    <Theory>
    <InlineData(0, 3)>
    <InlineData(2, 1)>
    Public Sub MaxMessageCount_limits_the_messages_processed(ByVal maximum As Integer, ByVal left As Integer)
        Deliver("First", "a.pdf")
        Deliver("Second", "b.pdf")
        Deliver("Third", "c.pdf")

        Processor("backup@example.com").ProcessEmailMessages(maximum)

        Assert.Equal(left, Count())
        Assert.Equal(3 - left, Forwarded().Count)
    End Sub

    <Fact>
    Public Sub A_message_without_a_PDF_is_forwarded_with_the_unable_to_process_text()
        Deliver("Question", "notes.txt")

        Dim folder As String = Processor("backup@example.com").ProcessEmailMessages(10)

        Dim sent As MimeMessage = Forwarded().Single()
        ' The fixed notice, then "Email is not processed", then the original body, all joined with
        ' no separator.
        Assert.StartsWith("We were unable to process this attachment via Process Email.Email is not processedBody of Question", sent.TextBody)
        Assert.Empty(sent.Attachments)
        Assert.Empty(Directory.GetFiles(folder))
    End Sub

    ''' <summary>
    ''' An empty address and "nobody" (no at sign or dot) get nothing. In the mixed case, ";" and
    ''' "^" separate the addresses, and only the two valid ones receive mail.
    ''' </summary>
    <Theory>
    <InlineData("", "")>
    <InlineData("nobody", "")>
    <InlineData("nobody;backup@example.com^audit@example.com", "backup@example.com, audit@example.com")>
    Public Sub Only_forward_addresses_with_at_and_dot_get_mail_and_every_message_is_deleted(ByVal forwardTo As String, ByVal recipients As String)
        Deliver("Invoice 1", "a.pdf")

        Processor(forwardTo).ProcessEmailMessages(10)

        Assert.Equal(recipients, String.Join(", ", Forwarded().Select(Function(m) m.To.ToString())))
        Assert.Equal(0, Count())
    End Sub

    <Fact>
    Public Sub The_same_attachment_name_in_two_messages_is_saved_twice_under_the_counter()
        Deliver("First", "inv.pdf")
        Deliver("Second", "inv.pdf")

        Dim folder As String = Processor("backup@example.com").ProcessEmailMessages(10)

        Dim saved As String() = Directory.GetFiles(folder).Select(Function(f) File.ReadAllText(f)).OrderBy(Function(f) f).ToArray()
        Assert.Equal({"%PDF-1.4 First inv.pdf", "%PDF-1.4 Second inv.pdf"}, saved)
        ' The counters 1 and 2 keep two attachments with the same name from overwriting each
        ' other.
        Assert.Equal({"1inv.pdf", "2inv.pdf"}, Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
    End Sub

    Private Function Count() As Integer
        Return Mail.GetEmailCount("localhost", 8110, False, "checks", "checks")
    End Function

    Private Function Processor(ByVal forwardTo As String) As talrarelProcessEmail
        ' The ports and the checks/checks login match the servers on the test machine, and Count
        ' uses the same values.
        Return New talrarelProcessEmail With {.EmailHostName = "localhost", .EmailPort = 8110, .Username = "checks", .EmailPassword = "checks", .FWBackupToEmailAddr = forwardTo,
                                              .SMTPServerName = "localhost", .SMTPPort = 8025, .EmailId = "checks@example.com", .EmailServerTimeOut = 30}
    End Function

    Private Function Forwarded() As List(Of MimeMessage)
        ' Each file in the SMTP sink is one forwarded message.
        Return Directory.GetFiles(SmtpMailbox).Select(Function(f) MimeMessage.Load(f)).ToList()
    End Function

    ''' <summary>
    ''' Puts a message into the mailbox, with an attachment of each name whose content names the
    ''' message and the attachment. File names sort in delivery order.
    ''' </summary>
    Private Sub Deliver(ByVal subject As String, ByVal ParamArray attachments As String())
        Dim message As New System.Text.StringBuilder
        message.Append("From: vendor@example.com" & vbCrLf & "To: checks@localhost" & vbCrLf & "Subject: " & subject & vbCrLf & "MIME-Version: 1.0" & vbCrLf &
                       "Content-Type: multipart/mixed; boundary=part" & vbCrLf & vbCrLf & "--part" & vbCrLf & "Content-Type: text/plain" & vbCrLf & vbCrLf & "Body of " & subject & vbCrLf)
        For Each name As String In attachments
            ' Every attachment is declared application/octet-stream, so in these tests only the
            ' file name tells a PDF from notes.txt.
            message.Append("--part" & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf & "Content-Disposition: attachment; filename=" & name & vbCrLf &
                           "Content-Transfer-Encoding: base64" & vbCrLf & vbCrLf & Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes("%PDF-1.4 " & subject & " " & name)) & vbCrLf)
        Next
        ' The closing boundary ends the multipart body. Without it the last part would be left
        ' open.
        message.Append("--part--" & vbCrLf)
        File.WriteAllText(Path.Combine(Mailbox, "new", Date.Now.Ticks & ".eml"), message.ToString())
    End Sub
End Class
