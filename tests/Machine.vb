''' <summary>
''' What run.sh starts on this machine: the repository's folders, the check service, the CUPS
''' printers' PDFs, the POP3 mailbox and the SMTP sink.
''' </summary>
Friend Module Machine
    Friend ReadOnly Repository As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
    Friend Const ServiceUrl As String = "http://localhost:8708/GLyCheckUtils.asmx"
    Friend Const PdfFolder As String = "/tmp/talralix/pdf"
    Friend Const Mailbox As String = "/tmp/talralix/mail/checks/Maildir"
    Friend Const SmtpMailbox As String = "/tmp/talralix/smtp/new"

    Friend Function Run(ByVal command As String, ByVal arguments As String) As String
        Dim info As New ProcessStartInfo(command, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(info)
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function

    ''' <summary>
    ''' Runs print, waits until CUPS has no job left, and returns the new PDFs in job order: the
    ''' printer ("check" or "copy") and the text of each.
    ''' </summary>
    Friend Function PrintJobs(ByVal print As Action) As List(Of (Printer As String, Text As String))
        Dim before As New HashSet(Of String)(Directory.GetFiles(PdfFolder, "*.pdf", SearchOption.AllDirectories))
        print()
        Dim deadline As Date = Date.Now.AddSeconds(60)
        While Run("lpstat", "-o") <> "" AndAlso Date.Now < deadline
            Threading.Thread.Sleep(200)
        End While
        Return (From pdf In Directory.GetFiles(PdfFolder, "*.pdf", SearchOption.AllDirectories)
                Where Not before.Contains(pdf)
                Order By CInt(Path.GetFileNameWithoutExtension(pdf).Split("_"c).Last())
                Select (Path.GetFileName(Path.GetDirectoryName(pdf)), Run("pdftotext", "-layout " & pdf & " -"))).ToList()
    End Function
End Module
