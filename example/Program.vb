Imports System.IO
Imports System.Net.Mail

''' <summary>
''' Does a web page's part: creates one of the library's classes, sets the properties given as
''' Name=Value, calls the method with the remaining arguments and prints what comes back.
''' </summary>
Module Program
    Function Main(ByVal args As String()) As Integer
        Dim component As Object = Nothing
        If args.Length >= 2 Then
            Select Case args(0)
                Case "ScreenInfo" : component = New TalraLix.talrarelScreenInfo
                Case "yCheck" : component = New TalraLix.talrarelyCheck
                Case "ProcessEmail" : component = New TalraLix.talrarelProcessEmail
            End Select
        End If
        If component Is Nothing Then
            Console.Error.WriteLine("usage: TalraLixExample.exe ScreenInfo|yCheck|ProcessEmail [Property=Value ...] Method [argument ...]")
            Return 2
        End If

        Dim i As Integer = 1
        While i < args.Length - 1 AndAlso args(i).Contains("=")
            Dim pair As String() = args(i).Split({"="c}, 2)
            CallByName(component, pair(0), CallType.Let, pair(1))
            i += 1
        End While
        Dim method As String = args(i)
        Dim arguments As Object() = args.Skip(i + 1).ToArray()
        ' A page hands SavePOP3Dll a stream; here it is the file named on the command line.
        If method = "SavePOP3Dll" Then arguments = {File.OpenRead(args(i + 1))}

        Dim result As Object
        Try
            result = CallByName(component, method, CallType.Method, arguments)
        Catch ex As Exception
            Console.Error.WriteLine("Error: " & ex.Message)
            Return 1
        End Try
        If TypeOf result Is String() Then
            For Each line As String In CType(result, String())
                Console.WriteLine(line)
            Next
        ElseIf TypeOf result Is MailMessage Then
            Dim message As MailMessage = CType(result, MailMessage)
            Console.WriteLine("Subject: " & message.Subject)
            For Each attachment As Attachment In message.Attachments
                Console.WriteLine("Attachment: " & attachment.Name)
            Next
        Else
            Console.WriteLine(result)
        End If
        Return 0
    End Function
End Module
