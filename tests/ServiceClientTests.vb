''' <summary>
''' Exercises the Svc.GLyCheckUtils client against the service at ServiceUrl. The first test makes
''' plain calls for batch, cheque, image and spool data, then marks a print batch as printed. The
''' second test makes asynchronous calls whose results arrive through completed events. The two
''' async calls share one AutoResetEvent, and each call is waited on before the next one starts, so
''' each Set is matched by exactly one wait. A service fault surfaces only when the handler reads
''' e.Result, and its message is found in InnerException.
''' </summary>
Public Class ServiceClientTests
    <Fact>
    Public Sub The_client_calls_the_service_of_the_URL_setting()
        Dim service As New Svc.GLyCheckUtils

        Assert.Equal(ServiceUrl, service.Url)
        Assert.Equal("OK", service.Ping())
        Dim batch As Svc.Batch = service.GetBatchData("cookie", "01", "PAY1", "").Single()
        ' The amount is formatted with the invariant culture, so the check does not depend on the
        ' machine's locale.
        Assert.Equal({"1001", "3", "2537.67", "$2,537.67"}, {batch.BatchId, CStr(batch.BatchCount), batch.BatchAmount.ToString(Globalization.CultureInfo.InvariantCulture), batch.BatchAmountFormatted})
        Dim cheque As Svc.Cheque = service.GetChequeData("cookie", "01", "PAY2", 6002, 6002, "").Single()
        Assert.Equal({"5", "6002", "Harbor ""Fresh"" Fish", "$75.25", "12/03/2026"}, {cheque.CheckId, cheque.CheckNumber, cheque.Payee, cheque.AmountFormatted, cheque.CheckDateFormatted})
        Assert.Equal(New Date(2026, 12, 3), cheque.CheckDate)
        Assert.Equal(File.ReadAllBytes(Path.Combine(Repository, "stubs", "GLyCheckUtils", "images", "SIG2.BMP")), service.CheckImage("cookie", "SIG2.BMP"))

        Dim id As Long = service.InsertPrintCheckBatch("cookie", Environment.MachineName, "CheckPrinter", "CopyPrinter", 1)
        Dim spool As String = Text.Encoding.UTF8.GetString(service.GetYCheckFile("cookie", 0, {4L}, id, "SIG1.BMP", "SIG2.BMP"))
        Assert.Contains("Print,""Northwind Traders""", spool)
        Assert.Contains("PaintPicture,SIG2.BMP", spool)
        Assert.DoesNotContain("Fresh", spool)
        service.PrintCheckBatchSuccessful("cookie", id)
        Assert.False(service.GetChequeData("cookie", "01", "PAY2", 6001, 6001, "").Single().PrintCheck)
    End Sub

    <Fact>
    Public Sub Async_calls_hand_the_result_or_the_fault_to_their_completed_event()
        Dim service As New Svc.GLyCheckUtils
        Dim done As New Threading.AutoResetEvent(False)
        Dim cheques As Svc.Cheque() = Nothing
        Dim fault As Exception = Nothing
        AddHandler service.GetChequeDataCompleted, Sub(sender, e)
                                                       cheques = e.Result
                                                       done.Set()
                                                   End Sub
        AddHandler service.GetYCheckFileCompleted, Sub(sender, e)
                                                       ' Record.Exception captures the throw from reading
                                                       ' e.Result instead of letting it escape the handler.
                                                       fault = Record.Exception(Function() e.Result)
                                                       done.Set()
                                                   End Sub

        service.GetChequeDataAsync("cookie", "01", "PAY1", 5001, 5002, "")
        Assert.True(done.WaitOne(10000))
        service.GetYCheckFileAsync("cookie", 0, Nothing, 999999, "", "")
        Assert.True(done.WaitOne(10000))

        Assert.Equal({"Acme Office Supplies", "Blue River Farms"}, cheques.Select(Function(c) c.Payee))
        Assert.Contains("Print batch 999999 not found.", fault.InnerException.Message)
    End Sub
End Class
