' Fetches mail from a POP3 mailbox through a client class loaded late-bound from a DLL beside the
' application. Each message's PDF attachments are saved under a fresh folder in the user's
' Documents, and the message is forwarded with those files over SMTP to backup addresses.
' ProcessEmailMessages reads its POP3 settings from the Email*, Username and EmailPassword
' properties, while ForwardBackupEmails uses the SMTP* and EmailId properties with the same
' password, so a caller sets these first. SavePOP3Dll and IsPOP3DllExist let a caller put the DLL
' in place before any POP3 method runs. GetEmailCount and GetEmailMessage take their connection
' values as arguments instead of the properties.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Net.Mail

''' <summary>
''' The GUIDs are the constants below; changing them breaks COM clients that are already
''' registered.
''' </summary>
<ComClass(talrarelProcessEmail.ClassId, talrarelProcessEmail.InterfaceId, talrarelProcessEmail.EventsId)> _
Public Class talrarelProcessEmail

#Region "COM GUIDs"
  Public Const ClassId As String = "5aa3a4b3-6461-4dff-b6c4-b5476583b968"
  Public Const InterfaceId As String = "f4ce8ef1-e216-4d3d-80ad-c29567350576"
  Public Const EventsId As String = "99f009f5-bf95-454a-93a3-02eaa154346c"
#End Region

  Private myEmailHostName As String
  Private myEmailPort As Integer
  Private myIsEmailSSL As Boolean
  Private myUsername As String
  Private myEmailPassword As String
  Private myFWBackupToEmailAddr As String
  Private mySMTPServerName As String
  Private mySMTPPort As Integer
  Private myEmailId As String
  Private myIsSmtpSSL As Boolean
  Private myEmailServerTimeOut As Integer

  ''' <summary>
  ''' Where GetPOP3ClientObject loads the POP3 client DLL from.
  ''' </summary>
  Private Function POP3DllPath() As String
    Return My.Application.Info.DirectoryPath + "\TALRAREL.Utils.Lorlavel.Pop3.dll"
  End Function

  Public Function IsPOP3DllExist() As Boolean
    Return File.Exists(POP3DllPath())
  End Function

  Public Function SavePOP3Dll(ByVal stream As System.IO.Stream) As Boolean
    ' FileMode.Create replaces any existing DLL, and the stream is copied from its current
    ' position; any I/O failure propagates, so True is the only value returned.
    Using dll As New FileStream(POP3DllPath(), FileMode.Create)
      stream.CopyTo(dll)
    End Using
    Return True
  End Function

  Public Property EmailHostName() As String
    Get
      Return myEmailHostName
    End Get
    Set(ByVal value As String)
      myEmailHostName = value
    End Set
  End Property

  Public Property EmailPort() As Integer
    Get
      Return myEmailPort
    End Get
    Set(ByVal value As Integer)
      myEmailPort = value
    End Set
  End Property


  Public Property IsEmailSSL() As Boolean
    Get
      Return myIsEmailSSL
    End Get
    Set(ByVal value As Boolean)
      myIsEmailSSL = value
    End Set
  End Property

  Public Property Username() As String
    Get
      Return myUsername
    End Get
    Set(ByVal value As String)
      myUsername = value
    End Set
  End Property

  Public Property EmailPassword() As String
    Get
      Return myEmailPassword
    End Get
    Set(ByVal value As String)
      myEmailPassword = value
    End Set
  End Property

  Public Property FWBackupToEmailAddr() As String
    Get
      Return myFWBackupToEmailAddr
    End Get
    Set(ByVal value As String)
      myFWBackupToEmailAddr = value
    End Set
  End Property

  Public Property SMTPServerName() As String
    Get
      Return mySMTPServerName
    End Get
    Set(ByVal value As String)
      mySMTPServerName = value
    End Set
  End Property

  Public Property SMTPPort() As Integer
    Get
      Return mySMTPPort
    End Get
    Set(ByVal value As Integer)
      mySMTPPort = value
    End Set
  End Property

  Public Property EmailId() As String
    Get
      Return myEmailId
    End Get
    Set(ByVal value As String)
      myEmailId = value
    End Set
  End Property


  Public Property IsSmtpSSL() As Boolean
    Get
      Return myIsSmtpSSL
    End Get
    Set(ByVal value As Boolean)
      myIsSmtpSSL = value
    End Set
  End Property

  Public Property EmailServerTimeOut() As Integer
    Get
      Return myEmailServerTimeOut
    End Get
    Set(ByVal value As Integer)
      myEmailServerTimeOut = value
    End Set
  End Property

  ''' <summary>
  ''' Connects with the given arguments rather than the properties and reads MessageCount from the
  ''' Stat result; Noop and Quit end the session before the Using block disposes the client, and
  ''' errors from any step reach the caller.
  ''' </summary>
  Public Function GetEmailCount(ByVal HostName As String, ByVal EmailPort As Integer, ByVal IsSSL As Boolean, ByVal Email As String, _
                                ByVal EmailPassword As String) As Integer
    Dim iCnt As Integer = 0
    Dim oPOP3 As Object
    oPOP3 = GetPOP3ClientObject(HostName, EmailPort, IsSSL, Email, EmailPassword)
    Using oPOP3
      oPOP3.Authenticate()
      oPOP3.Stat()
      Dim stat As Object = oPOP3.Stat()
      iCnt = stat.MessageCount
      oPOP3.Noop()
      oPOP3.Quit()
    End Using
    Return iCnt
  End Function

  ''' <summary>
  ''' Returns sSavePath even when nothing was retrieved or the client is Nothing; the folder is
  ''' created only when a message is actually retrieved.
  ''' </summary>
  Public Function ProcessEmailMessages(ByVal MaxMessageCount As Integer) As String
    Dim strProcessEmailFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\Lorlavel\ProcessEmail\"
    ' A new GUID for each call keeps one run's files apart from every other run.
    Dim sSavePath As String = strProcessEmailFolder + "\" + Guid.NewGuid.ToString()
    Dim oPOP3 As Object
    oPOP3 = GetPOP3ClientObject(EmailHostName, EmailPort, IsEmailSSL, Username, EmailPassword)

    Dim messages As Object
    If Not oPOP3 Is Nothing Then
      Using oPOP3
        oPOP3.Authenticate()
        oPOP3.Stat()
        Dim stat As Object = oPOP3.Stat()
        messages = oPOP3.List()

        Dim counter As Integer = 0
        Dim count As Integer = 0
        If Not messages Is Nothing Then
          count = messages.Count()
        End If

        ' Caps the work at MaxMessageCount; with 10 listed and a cap of 3, indices 2, 1 and 0 are
        ' handled, in that order.
        If count > MaxMessageCount Then
          count = MaxMessageCount
        End If

        If count > 0 Then
          For i As Integer = count - 1 To 0 Step -1
            Dim item As Object = messages.Item(i)
            If Not item Is Nothing Then
              Dim message As Object = Nothing
              ' A failed retrieval is swallowed; message stays Nothing, so the save, forward and
              ' delete steps are skipped for this item and it stays on the server.
              Try
                message = oPOP3.RetrMailMessageEx(item)
              Catch ex As Exception

              End Try

              If Not message Is Nothing Then
                ' CurrentMsgFiles is emptied for every message so that it holds only the current
                ' message's PDFs, while the numbered copies directly under sSavePath build up
                ' across the run.
                If My.Computer.FileSystem.DirectoryExists(sSavePath + "\CurrentMsgFiles") Then
                  My.Computer.FileSystem.DeleteDirectory(sSavePath + "\CurrentMsgFiles", FileIO.DeleteDirectoryOption.DeleteAllContents)
                End If
                System.IO.Directory.CreateDirectory(sSavePath + "\CurrentMsgFiles")

                Dim FileNames As New Generic.List(Of String) 'record actual file names written to disk
                If Not message Is Nothing AndAlso Not message.Attachments Is Nothing AndAlso message.Attachments.Count > 0 Then
                  For Each attachment As Object In message.Attachments
                    ' The check is case-insensitive because of ToLower; non-PDF attachments are
                    ' neither saved nor forwarded.
                    If attachment.Name.ToLower.EndsWith(".pdf") Then
                      If (attachment.ContentStream.Length > 0) Then
                        Dim byData(attachment.ContentStream.Length - 1) As Byte
                        attachment.ContentStream.Read(byData, 0, byData.Length)
                        ' counter is shared by all messages in the run, so equal names stay
                        ' distinct; for example, a.pdf in two messages becomes 1a.pdf and then
                        ' 2a.pdf.
                        counter = counter + 1
                        ' GetFileName drops any directory part of the attachment name, so the file
                        ' lands directly in sSavePath.
                        Dim sAttachmentName As String = Path.GetFileName(CStr(attachment.Name))
                        Dim sFileName As String = sSavePath & "\" & counter & sAttachmentName
                        ' Only the copies under sSavePath are listed, and these are what
                        ' ForwardBackupEmails attaches.
                        FileNames.Add(sFileName) 'record actual file names written to disk
                        My.Computer.FileSystem.WriteAllBytes(sFileName, byData, False)
                        byData = Nothing
                        Dim DestFilename As String = sSavePath & "\CurrentMsgFiles\" & counter & sAttachmentName
                        My.Computer.FileSystem.CopyFile(sFileName, DestFilename)
                      End If
                    End If
                  Next
                End If
                ' The Boolean result is ignored, but an exception from forwarding leaves the
                ' message undeleted on the server and ends the run.
                ForwardBackupEmails(message, FileNames)
              End If

              ' Only a retrieved message is deleted.
              If Not message Is Nothing Then oPOP3.Dele(item)
            End If
          Next
        End If
        oPOP3.Noop()
        oPOP3.Quit()
      End Using
    End If
    Return sSavePath
  End Function

  Private Function ForwardBackupEmails(ByVal message As Object, ByVal FileNames As Generic.List(Of String)) As Boolean
    Try

      ' Appending an empty string turns Nothing into "", so an unset address counts as forwarding
      ' being off and is reported as success.
      If FWBackupToEmailAddr & "" = "" Then
        Return True
      End If
      Dim strRecipients() As String = Nothing
      If Not FWBackupToEmailAddr & "" = "" Then
        strRecipients = (FWBackupToEmailAddr & "").Replace(";", "^").Split("^"c)
      End If
      If Not strRecipients Is Nothing AndAlso strRecipients.Length > 0 Then
        ' Recipients without a server cannot be sent to, so the caller gets False.
        If SMTPServerName & "" = "" Then
          Return False
        Else

          ' The default is written back to the property, so later calls also see 25.
          If SMTPPort = 0 Then
            SMTPPort = 25
          End If

          Using client As New SmtpClient(SMTPServerName & "", SMTPPort)
            Dim fromId As String = EmailId & ""
            client.Credentials = New System.Net.NetworkCredential(fromId, EmailPassword & "")
            client.EnableSsl = IsSmtpSSL
            '*1000 to convert Timeout in seconds
            client.Timeout = EmailServerTimeOut * 1000
            ' The attachments are disposed too, which closes the saved PDFs; Mono's MailMessage.Dispose
            ' leaves them open.
            Using mail As New MailMessage, attachedFiles As AttachmentCollection = mail.Attachments
              With mail
                .From = New MailAddress(fromId)

                ' When no PDF was saved, the notice is placed before the original body; otherwise
                ' the body is copied unchanged.
                .Body = IIf(FileNames.Count = 0, "We were unable to process this attachment via Process Email." _
                + "Email is not processed", "") & message.Body
                .BodyEncoding = message.BodyEncoding
                .IsBodyHtml = message.IsBodyHtml
                .Sender = New MailAddress(fromId)
                .Subject = message.Subject
                .SubjectEncoding = message.SubjectEncoding
                For Each address As String In strRecipients
                  If Not address & "" = "" Then
                    ' An entry is kept only if it contains both "@" and "."; for example,
                    ' "ops@localhost" is dropped without an error.
                    If address.IndexOf("@"c) > -1 AndAlso address.IndexOf("."c) > -1 Then
                      .[To].Add(New System.Net.Mail.MailAddress(address))
                    End If
                  End If
                Next
                For Each sFilename As String In FileNames
                  mail.Attachments.Add(New Attachment(sFilename))
                Next
              End With
              ' If every entry was filtered out, nothing is sent and execution falls through to
              ' Return False.
              If mail.To.Count > 0 Then
                client.Send(mail)
                Return True
              End If
            End Using
          End Using
        End If
      End If


    Catch ex As Exception
      ' Every failure, including a send error, is passed on to the caller.
      Throw ex
    End Try
    Return False
  End Function

  ''' <summary>
  ''' Retrieves every listed message but keeps only the last one fetched, which is the one at list
  ''' index 0; with an empty list it returns the Integer MessageCount instead. Nothing is deleted
  ''' from the server.
  ''' </summary>
  Public Function GetEmailMessage(ByVal HostName As String, ByVal EmailPort As Integer, ByVal IsSSL As Boolean, ByVal Email As String, _
                                  ByVal EmailPassword As String) As Object
    Dim oMessage As Object
    Dim oPOP3 As Object
    oPOP3 = GetPOP3ClientObject(HostName, EmailPort, IsSSL, Email, EmailPassword)
    Using oPOP3
      oPOP3.Authenticate()
      oPOP3.Stat()
      Dim stat As Object = oPOP3.Stat()
      oMessage = stat.MessageCount


      Dim messages As Object = oPOP3.List()
      If messages.Count > 0 Then
        For counter As Integer = messages.Count - 1 To 0 Step -1
          Dim item As Object = messages.Item(counter)
          oMessage = oPOP3.RetrMailMessageEx(item)
        Next
      End If
      oPOP3.Noop()
      oPOP3.Quit()
    End Using
    Return oMessage
  End Function


  Private Function GetPOP3ClientObject(ByVal HostName As String, ByVal EmailPort As Integer, ByVal IsSSL As Boolean, ByVal Email As String, _
                               ByVal EmailPassword As String) As Object
    ' The client is loaded late-bound by reflection, so its members are resolved only at run time;
    ' the DLL must sit at POP3DllPath, under exactly that name.
    Dim pop3Assembly As Assembly = Assembly.LoadFile(POP3DllPath())
    ' GetType returns Nothing if the name is not found, which makes CreateInstance fail; the
    ' constructor must accept host, port, SSL flag, address and password in that order.
    Dim pop3Type As Type = pop3Assembly.GetType("TALRAREL.Utils.Lorlavel.Pop3.Mail.talrarelPop3Client")
    Return Activator.CreateInstance _
                (pop3Type, HostName, EmailPort, IsSSL, Email, EmailPassword)
  End Function

End Class
