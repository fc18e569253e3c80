' Wraps a remote SOAP service in a client class so callers can run seven operations: batch data,
' cheque data, a check image, marking a print batch successful, inserting a print batch, fetching
' a file, and ping. Each operation has a blocking method that calls Invoke and casts element 0 of
' the returned array. Each also has two Async overloads that pass a lazily cached callback to
' InvokeAsync. That callback wraps the InvokeCompletedEventArgs in a typed args object and raises
' the matching event only when a handler is attached. The shadowed Url and UseDefaultCredentials
' properties share one flag, so credentials switched on implicitly for a localhost endpoint are
' switched off again when Url moves elsewhere. Batch and Cheque are XML-serialized data holders,
' and the CompletedEventArgs classes rethrow a stored error or cancellation when Result is read.
Option Strict On
Option Explicit On


Namespace Svc
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="GLyCheckUtilsSoap", [Namespace]:="TALRAREL.WebServices.GLyCheckUtils")>  _
    Partial Public Class GLyCheckUtils
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each of the seven OperationCompleted fields starts as Nothing and is filled the first
        ''' time its Async overload runs, so later calls reuse the same delegate instance instead of
        ''' creating a new one.
        ''' </summary>
        Private GetBatchDataOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetChequeDataOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CheckImageOperationCompleted As System.Threading.SendOrPostCallback
        
        Private PrintCheckBatchSuccessfulOperationCompleted As System.Threading.SendOrPostCallback
        
        Private InsertPrintCheckBatchOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetYCheckFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private PingOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False means the current UseDefaultCredentials value was chosen implicitly for a
        ''' localhost URL, and the Url setter may clear it. True means the caller set it, or the
        ''' starting URL was not local, and the Url setter never touches credentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' The settings value goes through the shadowed Url setter below, not straight to the
            ' base property, so the local-to-remote credential check runs here too.
            Me.Url = My.MySettings.Default.TalraLix_localhost_GLyCheckUtils
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A non-local starting URL locks the flag to True, so later Url changes leave
                ' credentials as the caller or the base class left them.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so the flag stays False; going through
                    ' Me.UseDefaultCredentials would mark the setting as explicit.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Because this is Shadows, not Overrides, a caller holding the object as
        ''' SoapHttpClientProtocol reaches the base property and bypasses the flag update.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Once a caller sets this, the Url setter no longer clears credentials on any
                ' later endpoint change.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event GetBatchDataCompleted As GetBatchDataCompletedEventHandler
        
        '''<remarks/>
        Public Event GetChequeDataCompleted As GetChequeDataCompletedEventHandler
        
        '''<remarks/>
        Public Event CheckImageCompleted As CheckImageCompletedEventHandler
        
        '''<remarks/>
        Public Event PrintCheckBatchSuccessfulCompleted As PrintCheckBatchSuccessfulCompletedEventHandler
        
        '''<remarks/>
        Public Event InsertPrintCheckBatchCompleted As InsertPrintCheckBatchCompletedEventHandler
        
        '''<remarks/>
        Public Event GetYCheckFileCompleted As GetYCheckFileCompletedEventHandler
        
        '''<remarks/>
        Public Event PingCompleted As PingCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("TALRAREL.WebServices.GLyCheckUtils/GetBatchData", RequestNamespace:="TALRAREL.WebServices.GLyCheckUtils", ResponseNamespace:="TALRAREL.WebServices.GLyCheckUtils", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetBatchData(ByVal Cookies As String, ByVal BankCode As String, ByVal BatchCode As String, ByVal PrintType As String) As Batch()
            ' Invoke serializes the array by position into the wrapped, literal request element,
            ' so the order here must match the service's parameter order. The deserialized return
            ' value comes back as results(0), and a SOAP fault surfaces as an exception from
            ' Invoke.
            Dim results() As Object = Me.Invoke("GetBatchData", New Object() {Cookies, BankCode, BatchCode, PrintType})
            Return CType(results(0),Batch())
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetBatchDataAsync(ByVal Cookies As String, ByVal BankCode As String, ByVal BatchCode As String, ByVal PrintType As String)
            ' Passes Nothing as userState, so a call made this way cannot be singled out later
            ' through CancelAsync.
            Me.GetBatchDataAsync(Cookies, BankCode, BatchCode, PrintType, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetBatchDataAsync(ByVal Cookies As String, ByVal BankCode As String, ByVal BatchCode As String, ByVal PrintType As String, ByVal userState As Object)
            ' Only a Nothing check guards the lazy assignment, so a race on first use at worst
            ' assigns an equivalent delegate twice.
            If (Me.GetBatchDataOperationCompleted Is Nothing) Then
                Me.GetBatchDataOperationCompleted = AddressOf Me.OnGetBatchDataOperationCompleted
            End If
            ' Returns without waiting. When the call finishes, the callback is posted through the
            ' synchronization context captured at this point, which in a forms application means
            ' the UI thread. userState comes back on the completed args and is the key CancelAsync
            ' uses.
            Me.InvokeAsync("GetBatchData", New Object() {Cookies, BankCode, BatchCode, PrintType}, Me.GetBatchDataOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Receives the completion from InvokeAsync on the posted context, not on the thread that
        ''' made the request.
        ''' </summary>
        Private Sub OnGetBatchDataOperationCompleted(ByVal arg As Object)
            ' GetBatchDataCompletedEvent is the delegate field VB keeps behind the event. With no
            ' subscriber, the result and any error are silently dropped.
            If (Not (Me.GetBatchDataCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The args object carries the raw results array; reading its Result property later
                ' either casts element 0 or rethrows the stored Error or cancellation.
                RaiseEvent GetBatchDataCompleted(Me, New GetBatchDataCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("TALRAREL.WebServices.GLyCheckUtils/GetChequeData", RequestNamespace:="TALRAREL.WebServices.GLyCheckUtils", ResponseNamespace:="TALRAREL.WebServices.GLyCheckUtils", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetChequeData(ByVal Cookies As String, ByVal BankCode As String, ByVal BatchCode As String, ByVal CheckNum1 As Long, ByVal CheckNum2 As Long, ByVal PrintType As String) As Cheque()
            ' CheckNum1 and CheckNum2 are sent as Long values; nothing on the client checks their
            ' order or that one is below the other.
            Dim results() As Object = Me.Invoke("GetChequeData", New Object() {Cookies, BankCode, BatchCode, CheckNum1, CheckNum2, PrintType})
            ' A response with no cheques yields whatever the serializer produced for an empty or
            ' missing array; nothing here checks it.
            Return CType(results(0),Cheque())
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetChequeDataAsync(ByVal Cookies As String, ByVal BankCode As String, ByVal BatchCode As String, ByVal CheckNum1 As Long, ByVal CheckNum2 As Long, ByVal PrintType As String)
            Me.GetChequeDataAsync(Cookies, BankCode, BatchCode, CheckNum1, CheckNum2, PrintType, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetChequeDataAsync(ByVal Cookies As String, ByVal BankCode As String, ByVal BatchCode As String, ByVal CheckNum1 As Long, ByVal CheckNum2 As Long, ByVal PrintType As String, ByVal userState As Object)
            If (Me.GetChequeDataOperationCompleted Is Nothing) Then
                Me.GetChequeDataOperationCompleted = AddressOf Me.OnGetChequeDataOperationCompleted
            End If
            ' Same pattern as GetBatchDataAsync, with the six arguments in the same order as the
            ' blocking call.
            Me.InvokeAsync("GetChequeData", New Object() {Cookies, BankCode, BatchCode, CheckNum1, CheckNum2, PrintType}, Me.GetChequeDataOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetChequeDataOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetChequeDataCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event is raised only if a handler exists; otherwise the completion is
                ' dropped.
                RaiseEvent GetChequeDataCompleted(Me, New GetChequeDataCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("TALRAREL.WebServices.GLyCheckUtils/CheckImage", RequestNamespace:="TALRAREL.WebServices.GLyCheckUtils", ResponseNamespace:="TALRAREL.WebServices.GLyCheckUtils", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckImage(ByVal Cookies As String, ByVal FileName As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The XmlElement base64Binary attribute on the return type makes the serializer decode
            ' the response text into raw bytes, so results(0) is already a Byte array.
            Dim results() As Object = Me.Invoke("CheckImage", New Object() {Cookies, FileName})
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Overloads Sub CheckImageAsync(ByVal Cookies As String, ByVal FileName As String)
            Me.CheckImageAsync(Cookies, FileName, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub CheckImageAsync(ByVal Cookies As String, ByVal FileName As String, ByVal userState As Object)
            If (Me.CheckImageOperationCompleted Is Nothing) Then
                Me.CheckImageOperationCompleted = AddressOf Me.OnCheckImageOperationCompleted
            End If
            ' Only Cookies and FileName are sent; the image bytes arrive later in
            ' CheckImageCompletedEventArgs.Result.
            Me.InvokeAsync("CheckImage", New Object() {Cookies, FileName}, Me.CheckImageOperationCompleted, userState)
        End Sub
        
        Private Sub OnCheckImageOperationCompleted(ByVal arg As Object)
            If (Not (Me.CheckImageCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CheckImageCompleted(Me, New CheckImageCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("TALRAREL.WebServices.GLyCheckUtils/PrintCheckBatchSuccessful", RequestNamespace:="TALRAREL.WebServices.GLyCheckUtils", ResponseNamespace:="TALRAREL.WebServices.GLyCheckUtils", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub PrintCheckBatchSuccessful(ByVal Cookies As String, ByVal PrintCheckBatchId As Long)
            ' This operation has no return value, so the array from Invoke is discarded; success
            ' is shown only by the absence of an exception.
            Me.Invoke("PrintCheckBatchSuccessful", New Object() {Cookies, PrintCheckBatchId})
        End Sub
        
        '''<remarks/>
        Public Overloads Sub PrintCheckBatchSuccessfulAsync(ByVal Cookies As String, ByVal PrintCheckBatchId As Long)
            Me.PrintCheckBatchSuccessfulAsync(Cookies, PrintCheckBatchId, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub PrintCheckBatchSuccessfulAsync(ByVal Cookies As String, ByVal PrintCheckBatchId As Long, ByVal userState As Object)
            If (Me.PrintCheckBatchSuccessfulOperationCompleted Is Nothing) Then
                Me.PrintCheckBatchSuccessfulOperationCompleted = AddressOf Me.OnPrintCheckBatchSuccessfulOperationCompleted
            End If
            ' Completion for this operation carries no result, only error, cancellation and
            ' userState.
            Me.InvokeAsync("PrintCheckBatchSuccessful", New Object() {Cookies, PrintCheckBatchId}, Me.PrintCheckBatchSuccessfulOperationCompleted, userState)
        End Sub
        
        Private Sub OnPrintCheckBatchSuccessfulOperationCompleted(ByVal arg As Object)
            If (Not (Me.PrintCheckBatchSuccessfulCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Plain AsyncCompletedEventArgs is used because there is no result to expose;
                ' handlers should check Error and Cancelled themselves, since no Result property
                ' will rethrow.
                RaiseEvent PrintCheckBatchSuccessfulCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("TALRAREL.WebServices.GLyCheckUtils/InsertPrintCheckBatch", RequestNamespace:="TALRAREL.WebServices.GLyCheckUtils", ResponseNamespace:="TALRAREL.WebServices.GLyCheckUtils", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function InsertPrintCheckBatch(ByVal Cookies As String, ByVal MachineName As String, ByVal CheckPrinter As String, ByVal CopyPrinter As String, ByVal NumberOfCopies As Integer) As Long
            ' NumberOfCopies is sent as an Integer; no range check is made on the client.
            Dim results() As Object = Me.Invoke("InsertPrintCheckBatch", New Object() {Cookies, MachineName, CheckPrinter, CopyPrinter, NumberOfCopies})
            ' CType unboxes the Long that the serializer placed in results(0); Option Strict
            ' requires this explicit conversion from Object.
            Return CType(results(0),Long)
        End Function
        
        '''<remarks/>
        Public Overloads Sub InsertPrintCheckBatchAsync(ByVal Cookies As String, ByVal MachineName As String, ByVal CheckPrinter As String, ByVal CopyPrinter As String, ByVal NumberOfCopies As Integer)
            Me.InsertPrintCheckBatchAsync(Cookies, MachineName, CheckPrinter, CopyPrinter, NumberOfCopies, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub InsertPrintCheckBatchAsync(ByVal Cookies As String, ByVal MachineName As String, ByVal CheckPrinter As String, ByVal CopyPrinter As String, ByVal NumberOfCopies As Integer, ByVal userState As Object)
            If (Me.InsertPrintCheckBatchOperationCompleted Is Nothing) Then
                Me.InsertPrintCheckBatchOperationCompleted = AddressOf Me.OnInsertPrintCheckBatchOperationCompleted
            End If
            ' Completion is reported through InsertPrintCheckBatchCompleted, whose args hold the
            ' returned Long.
            Me.InvokeAsync("InsertPrintCheckBatch", New Object() {Cookies, MachineName, CheckPrinter, CopyPrinter, NumberOfCopies}, Me.InsertPrintCheckBatchOperationCompleted, userState)
        End Sub
        
        Private Sub OnInsertPrintCheckBatchOperationCompleted(ByVal arg As Object)
            If (Not (Me.InsertPrintCheckBatchCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent InsertPrintCheckBatchCompleted(Me, New InsertPrintCheckBatchCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("TALRAREL.WebServices.GLyCheckUtils/GetYCheckFile", RequestNamespace:="TALRAREL.WebServices.GLyCheckUtils", ResponseNamespace:="TALRAREL.WebServices.GLyCheckUtils", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetYCheckFile(ByVal Cookies As String, ByVal CheckBatchId As Long, ByVal CheckIds() As Long, ByVal PrintCheckBatchId As Long, ByVal Primary As String, ByVal Secondary As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The CheckIds array is serialized element by element in its current order, and the
            ' response is base64-decoded into a Byte array as in CheckImage.
            Dim results() As Object = Me.Invoke("GetYCheckFile", New Object() {Cookies, CheckBatchId, CheckIds, PrintCheckBatchId, Primary, Secondary})
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetYCheckFileAsync(ByVal Cookies As String, ByVal CheckBatchId As Long, ByVal CheckIds() As Long, ByVal PrintCheckBatchId As Long, ByVal Primary As String, ByVal Secondary As String)
            Me.GetYCheckFileAsync(Cookies, CheckBatchId, CheckIds, PrintCheckBatchId, Primary, Secondary, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetYCheckFileAsync(ByVal Cookies As String, ByVal CheckBatchId As Long, ByVal CheckIds() As Long, ByVal PrintCheckBatchId As Long, ByVal Primary As String, ByVal Secondary As String, ByVal userState As Object)
            If (Me.GetYCheckFileOperationCompleted Is Nothing) Then
                Me.GetYCheckFileOperationCompleted = AddressOf Me.OnGetYCheckFileOperationCompleted
            End If
            ' The array reference is placed in the argument list and is serialized later on the
            ' request thread, so changing CheckIds before completion can change what is sent.
            Me.InvokeAsync("GetYCheckFile", New Object() {Cookies, CheckBatchId, CheckIds, PrintCheckBatchId, Primary, Secondary}, Me.GetYCheckFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetYCheckFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetYCheckFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetYCheckFileCompleted(Me, New GetYCheckFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("TALRAREL.WebServices.GLyCheckUtils/Ping", RequestNamespace:="TALRAREL.WebServices.GLyCheckUtils", ResponseNamespace:="TALRAREL.WebServices.GLyCheckUtils", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Ping() As String
            ' New Object(-1) {} is a zero-length array, because the operation takes no parameters;
            ' Invoke still needs an array, not Nothing.
            Dim results() As Object = Me.Invoke("Ping", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub PingAsync()
            Me.PingAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub PingAsync(ByVal userState As Object)
            If (Me.PingOperationCompleted Is Nothing) Then
                Me.PingOperationCompleted = AddressOf Me.OnPingOperationCompleted
            End If
            ' Uses the same empty argument array as the blocking Ping.
            Me.InvokeAsync("Ping", New Object(-1) {}, Me.PingOperationCompleted, userState)
        End Sub
        
        Private Sub OnPingOperationCompleted(ByVal arg As Object)
            If (Not (Me.PingCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent PingCompleted(Me, New PingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending asynchronous call whose userState matches; its completed event
            ' then reports Cancelled as True. Calls started with a Nothing userState cannot be
            ' targeted this way.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether an endpoint counts as local for the credential rules. Only the host name
        ''' and port are examined, and the path and scheme are ignored.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' A Nothing URL is treated as not local, before any parse is attempted.
                Return false
            End If
            ' Throws UriFormatException for a relative or malformed string, and that exception
            ' propagates into the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18060"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="TALRAREL.WebServices.GLyCheckUtils"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class Batch
        
        ''' <summary>
        ''' Every field is set only by the XML serializer or by a caller through the matching
        ''' property; none of the setters validate or convert.
        ''' </summary>
        Private batchIdField As String
        
        Private batchAmountField As Decimal
        
        Private batchCountField As Integer
        
        Private printCheckField As Boolean
        
        ''' <summary>
        ''' Held separately from BatchAmount and never derived from it here, so the two can disagree
        ''' if either one is set alone.
        ''' </summary>
        Private batchAmountFormattedField As String
        
        '''<remarks/>
        Public Property BatchId() As String
            Get
                Return Me.batchIdField
            End Get
            Set
                Me.batchIdField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property BatchAmount() As Decimal
            Get
                Return Me.batchAmountField
            End Get
            Set
                Me.batchAmountField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property BatchCount() As Integer
            Get
                Return Me.batchCountField
            End Get
            Set
                Me.batchCountField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property PrintCheck() As Boolean
            Get
                Return Me.printCheckField
            End Get
            Set
                Me.printCheckField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property BatchAmountFormatted() As String
            Get
                Return Me.batchAmountFormattedField
            End Get
            Set
                Me.batchAmountFormattedField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18060"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="TALRAREL.WebServices.GLyCheckUtils"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class Cheque
        
        ''' <summary>
        ''' Field names mirror the properties below; the XmlType namespace on the class ties these
        ''' elements to the service's schema.
        ''' </summary>
        Private payeeField As String
        
        ''' <summary>
        ''' CheckNumber is kept as text, unlike the Long check numbers that GetChequeData sends, and
        ''' no conversion between them happens in this class.
        ''' </summary>
        Private checkNumberField As String
        
        Private amountField As Decimal
        
        Private amountFormattedField As String
        
        ''' <summary>
        ''' A Date value type, so a response missing this element leaves it at Date's default value,
        ''' not Nothing.
        ''' </summary>
        Private checkDateField As Date
        
        ''' <summary>
        ''' A separate preformatted string; nothing keeps it in step with CheckDate.
        ''' </summary>
        Private checkDateFormattedField As String
        
        ''' <summary>
        ''' Held as a String, while GetYCheckFile takes its ids as a Long array; any parsing is left
        ''' to the caller.
        ''' </summary>
        Private checkIdField As String
        
        Private printCheckField As Boolean
        
        '''<remarks/>
        Public Property Payee() As String
            Get
                Return Me.payeeField
            End Get
            Set
                Me.payeeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property CheckNumber() As String
            Get
                Return Me.checkNumberField
            End Get
            Set
                Me.checkNumberField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Amount() As Decimal
            Get
                Return Me.amountField
            End Get
            Set
                Me.amountField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property AmountFormatted() As String
            Get
                Return Me.amountFormattedField
            End Get
            Set
                Me.amountFormattedField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property CheckDate() As Date
            Get
                Return Me.checkDateField
            End Get
            Set
                Me.checkDateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property CheckDateFormatted() As String
            Get
                Return Me.checkDateFormattedField
            End Get
            Set
                Me.checkDateFormattedField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property CheckId() As String
            Get
                Return Me.checkIdField
            End Get
            Set
                Me.checkIdField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property PrintCheck() As Boolean
            Get
                Return Me.printCheckField
            End Get
            Set
                Me.printCheckField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class GetBatchDataCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The raw array from InvokeCompletedEventArgs.Results is kept unconverted until Result is
        ''' read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend scope means only code in this assembly, here the completion callback, creates
        ''' these args.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Batch()
            Get
                ' Throws TargetInvocationException wrapping Error if the call failed, or
                ' InvalidOperationException if it was cancelled, so results(0) is only cast after
                ' a successful call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Batch())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class GetChequeDataCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Stores the array by reference, with the error, cancellation flag and userState going to
        ''' the base class.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Cheque()
            Get
                ' The same rethrow rule applies, so handlers should check Error or Cancelled
                ' before reading Result.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Cheque())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class CheckImageCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Same shape as the other args classes; results(0) holds the already-decoded image bytes.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Byte()
            Get
                ' After this check passes, element 0 is cast to a Byte array without a Nothing
                ' check.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
End Namespace
