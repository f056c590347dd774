' A client proxy for a SOAP service with three operations, each taking one argument and returning
' a string, together with the two data contracts those operations send. Every operation has a
' blocking call and an asynchronous pair of calls. The async call creates its completion callback
' once and reuses it. When a call completes, that callback wraps the outcome in an event-args type
' whose Result rethrows any error or cancellation. The endpoint URL comes from application
' settings, and default credentials follow whether that URL points at a local development host.
Option Strict On
Option Explicit On


Namespace com.ralratodownloads
    
    ''' <summary>
    ''' The base SoapHttpClientProtocol does all serialization and HTTP transport. This class adds
    ''' one wrapper per operation and keeps the credential setting in step with the URL.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="BasicHttpBinding_ITracker_Service", [Namespace]:="http://tempuri.org/")>  _
    Public Class Tracker_Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callbacks are created on the first async call of each operation and reused
        ''' after that, so repeated calls don't build new delegates.
        ''' </summary>
        Private AddSetupDataOperationCompleted As System.Threading.SendOrPostCallback
        
        Private TestOperationCompleted As System.Threading.SendOrPostCallback
        
        Private TestAgainOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This flag is true once credentials were settled, either by the constructor for a
        ''' non-local URL or by a caller through UseDefaultCredentials. While it is false, the Url
        ''' setter may switch default credentials back off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' Assigning through the shadowed Url runs its setter, but the base URL is still unset
            ' at this point, so no credential change happens here.
            Me.Url = Global.MidaTia.My.MySettings.Default.MidaTia_com_ralratodownloads_Tracker_Service
            ' A localhost URL on a high port turns default credentials on and marks the choice as
            ' automatic. Any other URL leaves the base default and marks the choice as explicit,
            ' so later URL changes won't touch credentials.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadowed so that changing the endpoint can also adjust the credential setting.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Default credentials are dropped only when the URL moves from a local one to a
                ' non-local one and nobody set them explicitly. For example, moving from localhost
                ' on port 8080 to a remote host turns them off, while a change from one remote URL
                ' to another does nothing.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Goes through MyBase so that this automatic change does not count as an
                    ' explicit choice.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment here counts as explicit, even one that keeps the current value, and it
        ''' stops the Url setter from overriding the setting.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' These events are raised from the completion callbacks only when a handler is attached.
        ''' The callback is posted through the synchronization context captured when the call
        ''' started, so in a Windows Forms app handlers run on the UI thread.
        ''' </summary>
        Public Event AddSetupDataCompleted As AddSetupDataCompletedEventHandler
        
        Public Event TestCompleted As TestCompletedEventHandler
        
        Public Event TestAgainCompleted As TestAgainCompletedEventHandler
        
        ''' <summary>
        ''' The SOAP action and namespaces must match the service contract exactly. Wrapped literal
        ''' style sends the argument inside an element named after the operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ITracker_Service/AddSetupData", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AddSetupData(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal SetupData As TrackerData) As <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> String
            ' Invoke blocks until the response arrives and throws on SOAP faults or transport
            ' errors. The single return value comes back as element 0 of the results array.
            Dim results() As Object = Me.Invoke("AddSetupData", New Object() {SetupData})
            ' Under Option Strict an explicit cast is needed. A nil response element gives
            ' Nothing.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub AddSetupDataAsync(ByVal SetupData As TrackerData)
            Me.AddSetupDataAsync(SetupData, Nothing)
        End Sub
        
        ''' <summary>
        ''' The userstate token identifies this call in the completion event, and CancelAsync takes
        ''' the same token to cancel it. Async calls pending at the same time need distinct tokens.
        ''' </summary>
        Public Overloads Sub AddSetupDataAsync(ByVal SetupData As TrackerData, ByVal userstate As Object)
            If (Me.AddSetupDataOperationCompleted Is Nothing) Then
                Me.AddSetupDataOperationCompleted = AddressOf Me.OnAddSetupDataOperationCompleted
            End If
            ' Returns at once; the result, error or cancellation arrives only through
            ' AddSetupDataCompleted.
            Me.InvokeAsync("AddSetupData", New Object() {SetupData}, Me.AddSetupDataOperationCompleted, userstate)
        End Sub
        
        ''' <summary>
        ''' arg is the InvokeCompletedEventArgs built by the base class. Its error, cancel flag and
        ''' user state are passed on so that Result can rethrow them later.
        ''' </summary>
        Private Sub OnAddSetupDataOperationCompleted(ByVal arg As Object)
            ' AddSetupDataCompletedEvent is the hidden delegate field Visual Basic creates for the
            ' event. Checking it skips building event args when no handler is attached.
            If (Not (Me.AddSetupDataCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AddSetupDataCompleted(Me, New AddSetupDataCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ITracker_Service/Test", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Test(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal sMessage As String) As <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> String
            ' Same synchronous pattern as AddSetupData, but with a plain string argument.
            Dim results() As Object = Me.Invoke("Test", New Object() {sMessage})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub TestAsync(ByVal sMessage As String)
            Me.TestAsync(sMessage, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same lazy-callback and userstate handling as AddSetupDataAsync, reporting through
        ''' TestCompleted.
        ''' </summary>
        Public Overloads Sub TestAsync(ByVal sMessage As String, ByVal userstate As Object)
            If (Me.TestOperationCompleted Is Nothing) Then
                Me.TestOperationCompleted = AddressOf Me.OnTestOperationCompleted
            End If
            Me.InvokeAsync("Test", New Object() {sMessage}, Me.TestOperationCompleted, userstate)
        End Sub
        
        Private Sub OnTestOperationCompleted(ByVal arg As Object)
            If (Not (Me.TestCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent TestCompleted(Me, New TestCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ITracker_Service/TestAgain", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TestAgain(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal oProduc As TestData) As <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> String
            ' Sends a TestData contract and returns the service's string reply, blocking like the
            ' other synchronous calls.
            Dim results() As Object = Me.Invoke("TestAgain", New Object() {oProduc})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub TestAgainAsync(ByVal oProduc As TestData)
            Me.TestAgainAsync(oProduc, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same async pattern, reporting through TestAgainCompleted.
        ''' </summary>
        Public Overloads Sub TestAgainAsync(ByVal oProduc As TestData, ByVal userstate As Object)
            If (Me.TestAgainOperationCompleted Is Nothing) Then
                Me.TestAgainOperationCompleted = AddressOf Me.OnTestAgainOperationCompleted
            End If
            Me.InvokeAsync("TestAgain", New Object() {oProduc}, Me.TestAgainOperationCompleted, userstate)
        End Sub
        
        Private Sub OnTestAgainOperationCompleted(ByVal arg As Object)
            If (Not (Me.TestAgainCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent TestAgainCompleted(Me, New TestAgainCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending async call started with the same userstate. Its completion event
        ''' then reports Cancelled, and reading Result throws.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userstate As Object)
            MyBase.CancelAsync(userstate)
        End Sub
        
        ''' <summary>
        ''' Decides whether a URL points at a development server on this machine: only the host name
        ''' localhost, in any case, with a port of 1024 or higher counts.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A missing or empty URL counts as not local and never reaches the Uri constructor.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed URL throws here, so the exception comes out of the
            ' constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' For example, localhost on port 8080 is local, and localhost on the default HTTP port
            ' 80 is not. A numeric loopback address is also not local, because only the host name
            ' is compared.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Data contract sent by AddSetupData. Its XML namespace must match the service's so that the
    ''' elements bind on the server. Each property is serialized as an element named after it, and
    ''' with IsNullable a Nothing value is sent as an explicit nil element instead of being left
    ''' out.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.6.1064.2"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.datacontract.org/2004/07/Service_Tracker")>  _
    Public Class TrackerData
        
        ''' <summary>
        ''' Backing fields only store what is assigned, with no checks or defaults, so any property
        ''' left unset goes out as nil.
        ''' </summary>
        Private sCompanyField As String
        
        Private sErrorsField As String
        
        Private sLKField As String
        
        Private sOSVerField As String
        
        Private sProductField As String
        
        Private sRBAField As String
        
        Private sRemoteSQLField As String
        
        Private sRemoteSSrsField As String
        
        Private sSCCMVerField As String
        
        Private sSQLVerField As String
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property sCompany() As String
            Get
                Return Me.sCompanyField
            End Get
            Set
                Me.sCompanyField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property sErrors() As String
            Get
                Return Me.sErrorsField
            End Get
            Set
                Me.sErrorsField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property sLK() As String
            Get
                Return Me.sLKField
            End Get
            Set
                Me.sLKField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property sOSVer() As String
            Get
                Return Me.sOSVerField
            End Get
            Set
                Me.sOSVerField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property sProduct() As String
            Get
                Return Me.sProductField
            End Get
            Set
                Me.sProductField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property sRBA() As String
            Get
                Return Me.sRBAField
            End Get
            Set
                Me.sRBAField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property sRemoteSQL() As String
            Get
                Return Me.sRemoteSQLField
            End Get
            Set
                Me.sRemoteSQLField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property sRemoteSSrs() As String
            Get
                Return Me.sRemoteSSrsField
            End Get
            Set
                Me.sRemoteSSrsField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property sSCCMVer() As String
            Get
                Return Me.sSCCMVerField
            End Get
            Set
                Me.sSCCMVerField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property sSQLVer() As String
            Get
                Return Me.sSQLVerField
            End Get
            Set
                Me.sSQLVerField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Smaller contract sent by TestAgain, using the same XML namespace and nil handling as
    ''' TrackerData.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.6.1064.2"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.datacontract.org/2004/07/Service_Tracker")>  _
    Public Class TestData
        
        Private sCompanyField As String
        
        Private sIPField As String
        
        Private sLKField As String
        
        Private sProductField As String
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property sCompany() As String
            Get
                Return Me.sCompanyField
            End Get
            Set
                Me.sCompanyField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property sIP() As String
            Get
                Return Me.sIPField
            End Get
            Set
                Me.sIPField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property sLK() As String
            Get
                Return Me.sLKField
            End Get
            Set
                Me.sLKField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property sProduct() As String
            Get
                Return Me.sProductField
            End Get
            Set
                Me.sProductField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Carries the outcome of an async AddSetupData call. The base class holds the error, the
    ''' cancel flag and the user state.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AddSetupDataCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw results array passed on from the completion callback; only element 0 is read.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userstate As Object)
            MyBase.New(exception, cancelled, userstate)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Reading Result rethrows the call's error, or throws on cancellation, through
        ''' RaiseExceptionIfNecessary. Handlers should check Error and Cancelled first if they must
        ''' not throw.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same shape as AddSetupDataCompletedEventArgs, for the Test operation.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class TestCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userstate As Object)
            MyBase.New(exception, cancelled, userstate)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same shape again, for TestAgain; Result likewise throws on error or cancellation.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class TestAgainCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userstate As Object)
            MyBase.New(exception, cancelled, userstate)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signatures for the three completion events. The sender is the proxy instance that
    ''' made the call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub AddSetupDataCompletedEventHandler(ByVal sender As Object, ByVal e As AddSetupDataCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub TestCompletedEventHandler(ByVal sender As Object, ByVal e As TestCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub TestAgainCompletedEventHandler(ByVal sender As Object, ByVal e As TestAgainCompletedEventArgs)
End Namespace
