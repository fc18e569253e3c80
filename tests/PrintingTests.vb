Imports System.Drawing.Printing
Imports System.Reflection

Public Class PrintingTests
    ''' <summary>
    ''' Logo and signature bitmaps are read from this folder; Settings passes it as BMPLocation, and
    ''' the DoPrint tests pass it directly.
    ''' </summary>
    Private ReadOnly Logos As String = Path.Combine(Repository, "example", "logos")

    <Fact>
    Public Sub Printer_lookups_list_the_CUPS_printers_and_their_trays()
        Dim yCheck As New talrarelyCheck

        ' Ping, the printer list, the tray list and the machine name all answer through one
        ' instance with no setup call first.
        Assert.Equal("OK", yCheck.Ping())
        Assert.Contains("CheckPrinter", yCheck.GetPrinters())
        Assert.Contains("CopyPrinter", yCheck.GetPrinters())
        Assert.Equal({"Printer Default", "Cassette", "Manual Feed"}, yCheck.GetPaperSources("CheckPrinter"))
        Assert.Equal(Environment.MachineName, yCheck.GetMachineName())
    End Sub

    <Fact>
    Public Sub DoPrint_prints_the_print_batch_and_reports_it_printed()
        Dim service As New Svc.GLyCheckUtils
        ' The returned id is what DoPrint later looks up and what the log line must name; the
        ' batch is registered with the same two printer names that DoPrint uses.
        Dim id As Long = service.InsertPrintCheckBatch("cookie", Environment.MachineName, "CheckPrinter", "CopyPrinter", 2)
        ' The return value is discarded; the call is made for its effect on this batch id before
        ' DoPrint runs.
        service.GetYCheckFile("cookie", 1001, Nothing, id, "", "")
        Dim result As String = Nothing

        ' DoPrint runs inside PrintJobs so the jobs it sends are recorded, and result is set from
        ' inside the lambda because DoPrint returns the status string.
        Dim jobs = PrintJobs(Sub() result = New talrarelyCheck().DoPrint("CheckPrinter", "Cassette", "CopyPrinter", "Printer Default", 2, False, False, Logos, "", "SIG1.BMP", "", ServiceUrl, id, "cookie"))

        Assert.Equal("Success", result)
        ' The checks, the extended stub of cheque 5003, the copies, the copy of the stub.
        Assert.Equal({"check", "copy", "copy", "copy"}, jobs.Select(Function(j) j.Printer))
        ' Every payee and amount must appear both on the check job and on the first copy job,
        ' jobs(2).
        For Each text As String In {"Acme Office Supplies", "$125.50", "Blue River Farms", "$980.00", "City Water, Inc.", "$1,432.17"}
            Assert.Contains(text, jobs(0).Text)
            Assert.Contains(text, jobs(2).Text)
        Next
        ' The MICR line of cheque 5003 belongs on the check job only; the copy must lack it and
        ' carry the non-negotiable mark instead.
        Assert.Contains("C5003C A021000021A 4410078812C", jobs(0).Text)
        Assert.Contains("Invoice 7744", jobs(1).Text)
        Assert.DoesNotContain("C5003C", jobs(2).Text)
        Assert.Contains("NON-NEGOTIABLE", jobs(2).Text)
        ' Success is also checked in the service's log file, so a print that never reported back
        ' fails here even when the jobs are right.
        Assert.Contains("Print batch " & id & " printed.", File.ReadAllText("/tmp/talralix/glycheckutils.log"))
    End Sub

    <Fact>
    Public Sub DoPrint_of_an_unknown_print_batch_returns_the_error_and_prints_nothing()
        Dim result As String = Nothing

        ' Id 999999 was never inserted, so DoPrint must return the service's error text instead of
        ' printing.
        Dim jobs = PrintJobs(Sub() result = New talrarelyCheck().DoPrint("CheckPrinter", "", "CopyPrinter", "", 1, False, False, Logos, "", "SIG1.BMP", "", ServiceUrl, 999999, "cookie"))

        Assert.Contains("Print batch 999999 not found.", result)
        ' No job at all may be sent, not even to the copy printer.
        Assert.Empty(jobs)
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub CopiesOnly_prints_copies_alone_without_MICR_and_NON_NEGOTIABLE_once_a_page(ByVal collate As Boolean)
        Dim jobs = Print(Settings(2, collate, copiesOnly:=True), Nothing, Cheque("Alpha", "SIG1.BMP"), Cheque("Beta", "SIG1.BMP"))

        Assert.All(jobs, Sub(j) Assert.Equal("copy", j.Printer))
        Dim text As String = String.Concat(jobs.Select(Function(j) j.Text))
        ' Splitting a string with n occurrences gives n+1 parts, so Length - 1 is the count: 2
        ' cheques × 2 copies = 4, whether collated or not.
        Assert.Equal(4, text.Split({"Alpha", "Beta"}, StringSplitOptions.None).Length - 1)
        Assert.Equal(4, text.Split({"NON-NEGOTIABLE"}, StringSplitOptions.None).Length - 1)
        ' C1234C is the MICR text of every test cheque, so its absence means no MICR line was
        ' printed.
        Assert.DoesNotContain("C1234C", text)
    End Sub

    <Fact>
    Public Sub Collate_prints_each_cheque_and_its_copy_before_the_next()
        Dim jobs = Print(Settings(2, collate:=True), Nothing, Cheque("Alpha"), Cheque("Beta"))

        ' With collate, each cheque's check job is followed by its copy, so both of Alpha's jobs
        ' come before Beta's.
        Assert.Equal({"check", "copy", "check", "copy"}, jobs.Select(Function(j) j.Printer))
        ' The payee is the first text each cheque prints, so the first word of a job's text names
        ' its cheque.
        Assert.Equal({"Alpha", "Alpha", "Beta", "Beta"}, jobs.Select(Function(j) j.Text.Trim().Split()(0)))
        Assert.Contains("C1234C", jobs(0).Text)
    End Sub

    <Fact>
    Public Sub PrintChecks_prints_a_second_job_on_the_same_instance()
        Dim printChecks As New talrarelPrintChecks

        ' Both calls share one talrarelPrintChecks, so state left from the first job must neither
        ' block Beta nor print Alpha again.
        Dim jobs = PrintJobs(Sub()
                                 printChecks.PrintChecks(Settings(1), Spool(Cheque("Alpha")), "", Nothing)
                                 printChecks.PrintChecks(Settings(1), Spool(Cheque("Beta")), "", Nothing)
                             End Sub)

        Assert.Equal({"Alpha", "Beta"}, jobs.Select(Function(j) j.Text.Trim().Split()(0)))
    End Sub

    <Fact>
    Public Sub An_extended_stub_goes_to_the_copy_printer_and_the_next_cheque_back_to_the_check_printer()
        ' Alpha's stub page must go out as its own job on the copy printer, and Beta must then
        ' return to the check printer.
        Dim jobs = Print(Settings(1), Nothing, Cheque("Alpha", stub:="Invoice 42"), Cheque("Beta"))

        Assert.Equal({"check", "copy", "check"}, jobs.Select(Function(j) j.Printer))
        Assert.Contains("Alpha", jobs(0).Text)
        Assert.Equal("Invoice 42", jobs(1).Text.Trim())
        Assert.Contains("Beta", jobs(2).Text)
    End Sub

    <Fact>
    Public Sub Images_are_asked_of_the_service_once_per_name()
        Dim asked As New List(Of String)
        ' The reply carries the SIG1.BMP bytes in base64 for every request, whatever name was
        ' asked for.
        Dim image As String = Convert.ToBase64String(File.ReadAllBytes(Path.Combine(Repository, "stubs", "GLyCheckUtils", "images", "SIG1.BMP")))
        Using listener As New Net.HttpListener
            listener.Prefixes.Add("http://localhost:8709/")
            listener.Start()
            Dim serving As New Threading.Thread(
                Sub()
                    Try
                        ' The loop runs until GetContext throws once the Using block disposes the
                        ' listener; the empty Catch then lets the thread end.
                        While True
                            Dim context As Net.HttpListenerContext = listener.GetContext()
                            ' The FileName element of each SOAP request is found by local name, so
                            ' its namespace does not matter.
                            asked.Add(XElement.Load(context.Request.InputStream).Descendants().First(Function(e) e.Name.LocalName = "FileName").Value)
                            Dim reply As Byte() = Text.Encoding.UTF8.GetBytes("<s:Envelope xmlns:s=""http://schemas.xmlsoap.org/soap/envelope/""><s:Body><CheckImageResponse xmlns=""TALRAREL.WebServices.GLyCheckUtils""><CheckImageResult>" & image & "</CheckImageResult></CheckImageResponse></s:Body></s:Envelope>")
                            context.Response.ContentType = "text/xml; charset=utf-8"
                            context.Response.OutputStream.Write(reply, 0, reply.Length)
                            context.Response.Close()
                        End While
                    Catch ex As Exception
                    End Try
                End Sub)
            serving.Start()

            ' The url argument points the image requests at this listener on port 8709.
            Print(Settings(1), "http://localhost:8709/", Cheque("Alpha", "SIG1.BMP"), Cheque("Beta", "SIG1.BMP"), Cheque("Gamma", "LOGO2.BMP"))
        End Using

        ' Three cheques name two distinct images, so exactly two requests in first-use order show
        ' that the repeated SIG1.BMP was not asked for again.
        Assert.Equal({"SIG1.BMP", "LOGO2.BMP"}, asked)
    End Sub

    <Theory>
    <InlineData("Manual Feed", "Manual Feed")>
    <InlineData("No Such Tray", Nothing)>
    Public Sub The_tray_is_looked_up_by_name_on_the_printer_of_the_pass(ByVal tray As String, ByVal expected As String)
        ' With copies only, the copy printer is the one in use, so CopyPaperSource is the tray
        ' that gets looked up.
        Dim settings As talrarelPrinterSettings = Me.Settings(1, copiesOnly:=True)
        settings.CopyPaperSource = tray
        Dim printChecks As New talrarelPrintChecks
        Dim file As String = Spool(Cheque("Alpha"))

        PrintJobs(Sub() printChecks.PrintChecks(settings, file, "", Nothing))

        ' The private pdoc field is read by reflection to see the printer and tray that the last
        ' pass set.
        Dim pdoc As PrintDocument = CType(GetType(talrarelPrintChecks).GetField("pdoc", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(printChecks), PrintDocument)
        Assert.Equal("CopyPrinter", pdoc.PrinterSettings.PrinterName)
        ' No tray of that name: the printer's default tray stays.
        Dim untouched As New PrintDocument
        untouched.PrinterSettings.PrinterName = "CopyPrinter"
        ' When expected is Nothing, If falls back to the default tray's name of a fresh
        ' CopyPrinter document; "Manual Feed" must be selected as named.
        Assert.Equal(If(expected, untouched.DefaultPageSettings.PaperSource.SourceName), pdoc.DefaultPageSettings.PaperSource.SourceName)
    End Sub

    <Fact>
    Public Sub ParseCSVLine_splits_at_commas_outside_quotes()
        Dim printChecks As New talrarelPrintChecks

        ' The comma inside quotes is kept, the quotes are removed and the spaces outside them are
        ' dropped, giving two fields.
        Assert.Equal({"Print", "Smith, Jones & Co"}, printChecks.ParseCSVLine("Print, ""Smith, Jones & Co"" "))
        ' Doubled quotes inside a quoted field become one quote, and an empty quoted field yields
        ' an empty string, giving Print, say "hi" and "".
        Assert.Equal({"Print", "say ""hi""", ""}, printChecks.ParseCSVLine("Print,""say """"hi"""""","""""))
        ' With True passed, the spaces inside the quotes survive as given.
        Assert.Equal({"Print", "  padded "}, printChecks.ParseCSVLine("Print,""  padded """, True))
        Assert.Equal({"EndDoc"}, printChecks.ParseCSVLine("EndDoc"))
    End Sub

    Private Function Settings(ByVal copies As Integer, Optional ByVal collate As Boolean = False, Optional ByVal copiesOnly As Boolean = False) As talrarelPrinterSettings
        Return New talrarelPrinterSettings With {.CheckPrinter = "CheckPrinter", .CopyPrinter = "CopyPrinter", .NumberOfCopies = copies, .Collate = collate, .CopiesOnly = copiesOnly, .BMPLocation = Logos}
    End Function

    ''' <summary>
    ''' The spool lines of a cheque: the payee, a signature where named, the non-negotiable mark,
    ''' the MICR line, and a page of extended stub where given.
    ''' </summary>
    Private Function Cheque(ByVal payee As String, Optional ByVal signature As String = Nothing, Optional ByVal stub As String = Nothing) As String()
        ' Each cheque starts with its own ScaleMode and font lines, so it does not rely on state
        ' left by the cheque before it.
        Dim lines As New List(Of String) From {"ScaleMode,1", "FontName,Arial", "FontSize,10", "CurrentX,720", "CurrentY,720", "Print," & payee}
        If signature IsNot Nothing Then lines.Add("PaintPicture," & signature & ",720,1440")
        ' The AdvMICR font and the C1234C line make the MICR text that tests look for on check
        ' jobs and must not find on copies.
        lines.AddRange({"CurrentX,720", "CurrentY,1440", "NonNegotiable,NON-NEGOTIABLE", "FontName,AdvMICR", "FontSize,12", "CurrentX,720", "CurrentY,2880", "Print,C1234C"})
        If stub IsNot Nothing Then lines.AddRange({"NewPage", "ScaleMode,1", "FontName,Arial", "FontSize,10", "CurrentX,720", "CurrentY,720", "Print," & stub})
        ' EndDoc ends each cheque's lines, so Spool can join cheques back to back in one file.
        lines.Add("EndDoc")
        Return lines.ToArray()
    End Function

    Private Function Spool(ByVal ParamArray cheques As String()()) As String
        ' Each call writes a fresh temporary file with one line per spool command, keeping the
        ' cheques in argument order.
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllLines(file, cheques.SelectMany(Function(c) c))
        Return file
    End Function

    Private Function Print(ByVal settings As talrarelPrinterSettings, ByVal url As String, ByVal ParamArray cheques As String()()) As List(Of (Printer As String, Text As String))
        Dim file As String = Spool(cheques)
        ' Each call uses a new talrarelPrintChecks; most tests pass url as Nothing, and the image
        ' test passes the listener address.
        Return PrintJobs(Sub() Call New talrarelPrintChecks().PrintChecks(settings, file, "", url))
    End Function
End Class
