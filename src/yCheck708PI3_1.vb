' Declares a scale unit enum and a printing contract that lists printers and paper sources and
' runs a print job.
Imports System
Imports System.Security.Permissions

Imports TalraLix.Svc


''' <summary>
''' Values start at 1, so the default value 0 matches no named member.
''' </summary>
Public Enum ScaleModeEnum
    Twips = 1
    Points = 2

End Enum
Public Interface yCheck708PI3_1
    Function Ping() As String
    Function GetPrinters() As String()
    Function GetPaperSources(ByVal PrinterName As String) As String()
    Function GetMachineName() As String
    ''' <summary>
    ''' Takes check and copy printer settings, a batch id and cookies, and returns a string.
    ''' </summary>
    Function DoPrint(ByVal CheckPrinter As System.String, ByVal CheckPaperSource As System.String, ByVal CopyPrinter As System.String, ByVal CopyPaperSource As System.String, ByVal NumberOfCopies As Integer, ByVal Collate As Boolean, ByVal CopiesOnly As Boolean, ByVal BMPLocation As System.String, ByVal XpsPrinter As String, ByVal Primary As String, ByVal Secondary As String, ByVal yCheckURL As String, ByVal PrintCheckBatchId As Long, ByVal Cookies As String) As System.String
End Interface
