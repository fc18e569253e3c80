''' <summary>
''' The printers, trays and options that talrarelPrintChecks prints a spool file with.
''' </summary>
Public Class talrarelPrinterSettings
    Public Property CheckPrinter As String
    Public Property CheckPaperSource As String
    Public Property CopyPrinter As String
    Public Property CopyPaperSource As String
    Public Property NumberOfCopies As Integer
    Public Property Collate As Boolean
    Public Property CopiesOnly As Boolean
    Public Property BMPLocation As String
End Class
