Imports System.Drawing.Printing
Imports System.IO

''' <summary>
''' Exposes the class to COM under the three GUID constants below, and each public member implements
''' one member of yCheck708PI3_1, so COM callers reach the class only through these members.
''' </summary>
<ComClass(talrarelyCheck.ClassId, talrarelyCheck.InterfaceId, talrarelyCheck.EventsId)> _
Public Class talrarelyCheck
    Implements yCheck708PI3_1

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs fix the COM identity of the class, its interface and its events.
    ''' </summary>
    Public Const ClassId As String = "08fbd1c6-87d3-47d7-8037-0317220e6e8e"
    Public Const InterfaceId As String = "e2392f38-4025-40f1-b03c-5330a125131f"
    Public Const EventsId As String = "75aeff54-ca6a-4310-a594-f5767bf27b56"
#End Region

    ''' <summary>
    ''' COM activation needs this public constructor with no parameters.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Function Ping() As String Implements yCheck708PI3_1.Ping
        Return "OK"
    End Function

    ''' <summary>
    ''' Copies the names in PrinterSettings.InstalledPrinters into a plain array, which COM callers
    ''' can read more easily than the collection; with no printers installed the array is empty.
    ''' </summary>
    Public Function GetPrinters() As String() Implements yCheck708PI3_1.GetPrinters
        Dim printers As New List(Of String)
        For Each name As String In PrinterSettings.InstalledPrinters
            printers.Add(name)
        Next
        Return printers.ToArray()
    End Function

    ''' <summary>
    ''' The tray names of the printer, as talrarelPrintChecks matches them.
    ''' </summary>
    Public Function GetPaperSources(ByVal PrinterName As String) As String() Implements yCheck708PI3_1.GetPaperSources
        Dim settings As New PrinterSettings
        ' Setting PrinterName chooses which printer's PaperSources are listed below.
        settings.PrinterName = PrinterName
        Dim sources As New List(Of String)
        For Each source As PaperSource In settings.PaperSources
            sources.Add(source.SourceName)
        Next
        Return sources.ToArray()
    End Function

    Public Function GetMachineName() As String Implements yCheck708PI3_1.GetMachineName
        Return Environment.MachineName
    End Function

    ''' <summary>
    ''' Fetches the spool file of the print batch from the service, prints it and reports the
    ''' batch printed. Returns "Success", or the error's message when anything failed.
    ''' </summary>
    Public Function DoPrint(ByVal CheckPrinter As System.String, ByVal CheckPaperSource As System.String, ByVal CopyPrinter As System.String, ByVal CopyPaperSource As System.String, ByVal NumberOfCopies As Integer, ByVal Collate As Boolean, ByVal CopiesOnly As Boolean, ByVal BMPLocation As System.String, ByVal XpsPrinter As String, ByVal Primary As String, ByVal Secondary As String, ByVal yCheckURL As String, ByVal PrintCheckBatchId As Long, ByVal Cookies As String) As System.String Implements yCheck708PI3_1.DoPrint
        ' Declared outside the Try so that Finally can see it; it stays Nothing when a failure
        ' comes before the temp file is made, and Finally then deletes nothing.
        Dim fileName As String = Nothing
        Try
            ' PrintChecks reads the printer choices from this one object instead of from separate
            ' arguments.
            Dim settings As New talrarelPrinterSettings
            settings.CheckPrinter = CheckPrinter
            settings.CheckPaperSource = CheckPaperSource
            settings.CopyPrinter = CopyPrinter
            settings.CopyPaperSource = CopyPaperSource
            settings.NumberOfCopies = NumberOfCopies
            settings.Collate = Collate
            settings.CopiesOnly = CopiesOnly
            settings.BMPLocation = BMPLocation

            Dim yCheckSvc As New Svc.GLyCheckUtils
            ' When no URL is given, the proxy keeps the Url it was built with.
            If yCheckURL IsNot Nothing Then yCheckSvc.Url = yCheckURL
            Dim spool As Byte() = yCheckSvc.GetYCheckFile(Cookies, 0, Nothing, PrintCheckBatchId, Primary, Secondary)
            ' GetTempFileName creates an empty file, and WriteAllBytes then overwrites it with the
            ' spool.
            fileName = Path.GetTempFileName()
            File.WriteAllBytes(fileName, spool)

            Dim printer As New talrarelPrintChecks
            printer.PrintChecks(settings, fileName, Cookies, yCheckURL)
            ' This line runs only if PrintChecks returned without throwing, so a failed print is
            ' never reported to the service as printed.
            yCheckSvc.PrintCheckBatchSuccessful(Cookies, PrintCheckBatchId)
            Return "Success"
        Catch ex As Exception
            ' Every failure, whether from the service, the file or the printer, comes back as a
            ' message instead of an exception, so callers must compare the result with "Success".
            Return ex.Message
        Finally
            ' Runs on success and on failure, after the return value is fixed, so the spool file
            ' never outlives the call.
            If fileName IsNot Nothing Then File.Delete(fileName)
        End Try
    End Function

End Class
