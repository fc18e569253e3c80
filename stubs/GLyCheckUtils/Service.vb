' Stand-in for the bank's GLyCheckUtils check web service (SOAP 1.1, document/literal), which
' can't be had here. It answers the seven operations that TalraLix's Svc.GLyCheckUtils calls, on
' http://localhost:8708/ (or the prefix given as the first argument), from the batches and cheques
' in checks.xml and the images in images/ beside it. Print batches are kept in memory: one that
' PrintCheckBatchSuccessful marks printed shows it in a line on standard output, and its cheques
' come back with PrintCheck False from GetChequeData (PrintCheck: still to be printed).
' Cookies are accepted as they come: the bank's sign-in is not rebuilt here.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text
Imports <xmlns="TALRAREL.WebServices.GLyCheckUtils">
Imports <xmlns:soap="http://schemas.xmlsoap.org/soap/envelope/">

Public Class Service
    Private Shared ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory
    Private Shared ReadOnly Data As XElement = XElement.Load(Path.Combine(Folder, "checks.xml"))
    Private Shared ReadOnly Money As CultureInfo = CultureInfo.GetCultureInfo("en-US")

    Public Shared Sub Main(ByVal args As String())
        Dim listener As New HttpListener
        listener.Prefixes.Add(If(args.Length > 0, args(0), "http://localhost:8708/"))
        listener.Start()
        Console.WriteLine("GLyCheckUtils stand-in listening on " & listener.Prefixes.First())
        While True
            Dim context As HttpListenerContext = listener.GetContext()
            Dim reply As XElement
            Try
                Dim request As XElement = XElement.Load(context.Request.InputStream).<soap:Body>.Elements().First()
                reply = <soap:Envelope><soap:Body><<%= request.Name.Namespace + (request.Name.LocalName & "Response") %>><%= Answer(request) %></></soap:Body></soap:Envelope>
            Catch ex As Exception
                context.Response.StatusCode = 500
                reply = <soap:Envelope><soap:Body><soap:Fault><faultcode xmlns="">soap:Server</faultcode><faultstring xmlns=""><%= ex.Message %></faultstring></soap:Fault></soap:Body></soap:Envelope>
            End Try
            Dim bytes As Byte() = New UTF8Encoding(False).GetBytes(reply.ToString(SaveOptions.DisableFormatting))
            context.Response.ContentType = "text/xml; charset=utf-8"
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        End While
    End Sub

    Private Shared Function Answer(ByVal request As XElement) As XElement
        Select Case request.Name.LocalName
            Case "Ping"
                Return <PingResult>OK</PingResult>
            Case "GetBatchData"
                Return <GetBatchDataResult><%= From batch In Batches(request)
                                               Let amount = batch.<Cheque>.Sum(Function(c) CDec(c.Attribute("Amount")))
                                               Select <Batch>
                                                          <BatchId><%= batch.@BatchId %></BatchId>
                                                          <BatchAmount><%= amount %></BatchAmount>
                                                          <BatchCount><%= batch.<Cheque>.Count() %></BatchCount>
                                                          <PrintCheck><%= batch.<Cheque>.Any(Function(c) c.@Printed Is Nothing) %></PrintCheck>
                                                          <BatchAmountFormatted><%= amount.ToString("C", Money) %></BatchAmountFormatted>
                                                      </Batch> %></GetBatchDataResult>
            Case "GetChequeData"
                Dim first As Long = CLng(request.<CheckNum1>.Value), last As Long = CLng(request.<CheckNum2>.Value)
                Return <GetChequeDataResult><%= From cheque In Batches(request).<Cheque>
                                                Where CLng(cheque.@CheckNumber) >= first AndAlso (last = 0 OrElse CLng(cheque.@CheckNumber) <= last)
                                                Let checkDate = CDate(cheque.Attribute("CheckDate")), amount = CDec(cheque.Attribute("Amount"))
                                                Select <Cheque>
                                                           <Payee><%= cheque.@Payee %></Payee>
                                                           <CheckNumber><%= cheque.@CheckNumber %></CheckNumber>
                                                           <Amount><%= amount %></Amount>
                                                           <AmountFormatted><%= amount.ToString("C", Money) %></AmountFormatted>
                                                           <CheckDate><%= checkDate %></CheckDate>
                                                           <CheckDateFormatted><%= checkDate.ToString("MM/dd/yyyy", Money) %></CheckDateFormatted>
                                                           <CheckId><%= cheque.@CheckId %></CheckId>
                                                           <PrintCheck><%= cheque.@Printed Is Nothing %></PrintCheck>
                                                       </Cheque> %></GetChequeDataResult>
            Case "CheckImage"
                Dim image As String = Path.Combine(Folder, "images", Path.GetFileName(request.<FileName>.Value))
                Return <CheckImageResult><%= Convert.ToBase64String(File.ReadAllBytes(image)) %></CheckImageResult>
            Case "InsertPrintCheckBatch"
                Dim id As Long = Data.<PrintBatch>.Select(Function(p) CLng(p.@Id)).DefaultIfEmpty(0).Max() + 1
                Data.Add(<PrintBatch Id=<%= id %> Cheques="" MachineName=<%= request.<MachineName>.Value %>
                             CheckPrinter=<%= request.<CheckPrinter>.Value %> CopyPrinter=<%= request.<CopyPrinter>.Value %>
                             NumberOfCopies=<%= request.<NumberOfCopies>.Value %>/>)
                Return <InsertPrintCheckBatchResult><%= id %></InsertPrintCheckBatchResult>
            Case "GetYCheckFile"
                Dim printBatch As XElement = FindPrintBatch(request)
                ' A check batch or check ids given put those cheques into the print batch.
                Dim checkBatchId As Long = CLng(request.<CheckBatchId>.Value)
                Dim ids As List(Of String) = request.<CheckIds>.<long>.Select(Function(e) e.Value).ToList()
                If checkBatchId <> 0 OrElse ids.Count > 0 Then
                    printBatch.@Cheques = String.Join(" ", From cheque In Data.<Batch>.<Cheque>
                                                           Where (checkBatchId = 0 OrElse cheque.Parent.@BatchId = CStr(checkBatchId)) AndAlso
                                                                 (ids.Count = 0 OrElse ids.Contains(cheque.@CheckId))
                                                           Select cheque.@CheckId)
                End If
                Dim chequeList As List(Of XElement) = Cheques(printBatch)
                If chequeList.Count = 0 Then Throw New ArgumentException("Print batch " & printBatch.@Id & " has no cheques.")
                Dim lines As New List(Of String)
                For Each cheque As XElement In chequeList
                    lines.AddRange(SpoolLines(cheque, request.<Primary>.Value, request.<Secondary>.Value))
                Next
                Dim spool As Byte() = New UTF8Encoding(False).GetBytes(String.Join(vbCrLf, lines) & vbCrLf)
                Return <GetYCheckFileResult><%= Convert.ToBase64String(spool) %></GetYCheckFileResult>
            Case "PrintCheckBatchSuccessful"
                Dim printBatch As XElement = FindPrintBatch(request)
                printBatch.@Printed = "true"
                For Each cheque As XElement In Cheques(printBatch)
                    cheque.@Printed = "true"
                Next
                Console.WriteLine("Print batch " & printBatch.@Id & " printed.")
                Return Nothing
        End Select
        Throw New ArgumentException("Unknown operation " & request.Name.LocalName & ".")
    End Function

    ''' <summary>
    ''' The check batches of the bank code and batch code asked for; an empty code matches all.
    ''' </summary>
    Private Shared Function Batches(ByVal request As XElement) As IEnumerable(Of XElement)
        Dim bank As String = request.<BankCode>.Value, code As String = request.<BatchCode>.Value
        Return From batch In Data.<Batch>
               Where (String.IsNullOrEmpty(bank) OrElse batch.@BankCode = bank) AndAlso (String.IsNullOrEmpty(code) OrElse batch.@BatchCode = code)
    End Function

    Private Shared Function FindPrintBatch(ByVal request As XElement) As XElement
        Dim id As String = request.<PrintCheckBatchId>.Value
        Dim printBatch As XElement = Data.<PrintBatch>.FirstOrDefault(Function(p) p.@Id = id)
        If printBatch Is Nothing Then Throw New ArgumentException("Print batch " & id & " not found.")
        Return printBatch
    End Function

    Private Shared Function Cheques(ByVal printBatch As XElement) As List(Of XElement)
        Dim ids As String() = printBatch.@Cheques.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
        Return Data.<Batch>.<Cheque>.Where(Function(c) ids.Contains(c.@CheckId)).ToList()
    End Function

    ''' <summary>
    ''' The spool commands of one cheque, in twips, within six inches of the left edge: the batch's
    ''' logo, number, date, payee and amount, the signatures named by Primary and Secondary, the non-negotiable mark
    ''' for copies, the MICR line, then the extended stub's lines on a page of their own.
    ''' </summary>
    Private Shared Function SpoolLines(ByVal cheque As XElement, ByVal primary As String, ByVal secondary As String) As List(Of String)
        Dim batch As XElement = cheque.Parent
        Dim lines As New List(Of String) From {"PaperSize,1", "ScaleMode,1"}
        If batch.@Logo IsNot Nothing Then lines.Add("PaintPicture2," & batch.@Logo & ",720,720")
        lines.AddRange({"FontName,Arial", "FontSize,10", "FontBold,-1"})
        lines.AddRange(Text(6480, 720, "Print", "No. " & cheque.@CheckNumber))
        lines.Add("FontBold,0")
        lines.AddRange(Text(6480, 1080, "Print", "Date " & CDate(cheque.Attribute("CheckDate")).ToString("MM/dd/yyyy", Money)))
        lines.AddRange(Text(720, 2160, "Print", "Pay to the order of"))
        lines.AddRange(Text(2880, 2160, "Print", cheque.@Payee))
        lines.AddRange(Text(7200, 2160, "PrintR", CDec(cheque.Attribute("Amount")).ToString("C", Money)))
        If Not String.IsNullOrEmpty(primary) Then lines.Add("PaintPicture," & primary & ",5040,3600")
        If Not String.IsNullOrEmpty(secondary) Then lines.Add("PaintPicture," & secondary & ",5040,4320")
        lines.AddRange({"FontName,Arial", "FontSize,14"})
        lines.AddRange(Text(5040, 3600, "NonNegotiable", "NON-NEGOTIABLE"))
        lines.AddRange({"FontName,AdvMICR", "FontSize,12"})
        lines.AddRange(Text(1440, 5040, "Print", "C" & cheque.@CheckNumber & "C A" & batch.@Routing & "A " & batch.@Account & "C"))
        If cheque.<Line>.Any() Then
            lines.AddRange({"NewPage", "ScaleMode,1", "FontName,Arial", "FontSize,10"})
            lines.AddRange(Text(720, 720, "Print", cheque.@Payee & " - cheque " & cheque.@CheckNumber))
            For i As Integer = 0 To cheque.<Line>.Count() - 1
                lines.AddRange(Text(720, 1440 + i * 360, "Print", cheque.<Line>(i).Value))
            Next
        End If
        lines.Add("EndDoc")
        Return lines
    End Function

    ''' <summary>
    ''' A position and a command with its text quoted, quotes in the text doubled.
    ''' </summary>
    Private Shared Function Text(ByVal x As Integer, ByVal y As Integer, ByVal command As String, ByVal value As String) As String()
        Return {"CurrentX," & x, "CurrentY," & y, command & ",""" & value.Replace("""", """""") & """"}
    End Function
End Class
