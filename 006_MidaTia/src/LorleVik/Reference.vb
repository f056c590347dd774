' Wraps a remote SOAP service in a client class with five operations, together with the
' serializable request and response types they exchange. Each operation has a blocking form and an
' event-based asynchronous form. A blocking call puts its single argument in an object array,
' passes it to the base protocol's Invoke, and casts element zero of the returned array to the
' declared type. An asynchronous call passes the same array to InvokeAsync with a cached
' completion callback, which wraps the outcome in an operation-specific event args object and
' raises the matching Completed event. The client also tracks whether credentials were chosen
' explicitly, so moving the endpoint off a local development host turns default credentials off
' only when they were switched on automatically.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace LorleVik
    
    ''' <summary>
    ''' Client for the service binding; each public operation maps by its method name and SOAP
    ''' action to a remote method, so renaming a method, a parameter or an attribute value changes
    ''' what is sent on the wire.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="BasicHttpsBinding_IESInfo", [Namespace]:="http://tempuri.org/")>  _
    Public Class BasicHttpsBinding_IESInfo
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' One cached completion delegate per operation; each stays Nothing until the first
        ''' asynchronous call of that operation creates it, and is reused for every later call.
        ''' </summary>
        Private CheckInformationOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetVersionTextOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetRenewalTextOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ProductCheckOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ValidLKOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Records whether UseDefaultCredentials counts as chosen (by the caller, or settled once
        ''' for a non-local endpoint) rather than switched on automatically for a local host; the
        ''' Url setter reads it to decide whether it may turn default credentials off again.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Points the client at its fixed service endpoint and settles the credential flag before
        ''' any call is made.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = "https://infoservice.example/RalratoInfo/LorleVik.svc"
            ' Me.Url and Me.UseDefaultCredentials here go through the shadowing properties, not
            ' the base ones, so the flag logic in both setters runs during construction too.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' Must follow the previous line: the UseDefaultCredentials setter has just marked
                ' the choice as explicit, and resetting the flag here marks it as automatic so
                ' that a later move to a non-local Url can undo it.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local endpoint the credential choice is treated as already made, so
                ' later Url changes never alter UseDefaultCredentials on their own.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Hides the base Url so that changing the endpoint can undo credentials that were switched
        ''' on only because the old endpoint was local.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three checks must hold: the old address is local, credentials were not
                ' chosen explicitly, and the new address is not local. Example: once default
                ' credentials were switched on automatically for localhost port 8080, setting Url
                ' to a remote host turns them off, while setting it to localhost port 9000 keeps
                ' them.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so the explicit flag stays False; going
                    ' through the shadowing setter would mark the choice as the caller's.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment through this property, even of the current value, marks the credential
        ''' choice as explicit, after which Url changes leave it alone.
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
        ''' Completion events for the asynchronous calls, one per operation, each raised only from
        ''' its matching On...OperationCompleted callback.
        ''' </summary>
        Public Event CheckInformationCompleted As CheckInformationCompletedEventHandler
        
        Public Event GetVersionTextCompleted As GetVersionTextCompletedEventHandler
        
        Public Event GetRenewalTextCompleted As GetRenewalTextCompletedEventHandler
        
        Public Event ProductCheckCompleted As ProductCheckCompletedEventHandler
        
        Public Event ValidLKCompleted As ValidLKCompletedEventHandler
        
        ''' <summary>
        ''' Document/literal wrapped: the argument travels as a child element named after the
        ''' parameter, inside a request element named after the operation. IsNullable makes a
        ''' Nothing argument go out as an explicit nil element rather than being left out.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/IESInfo/CheckInformation", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckInformation(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal oLorleVik As ESInput) As <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ESOutput
            ' The string must equal this method's own name, because Invoke looks the method up on
            ' the class to read its SOAP attributes. The response array holds the return value at
            ' index zero. A SOAP fault or transport failure surfaces as an exception from this
            ' call.
            Dim results() As Object = Me.Invoke("CheckInformation", New Object() {oLorleVik})
            ' A nil response element comes back as Nothing, so callers must allow for a missing
            ' ESOutput.
            Return CType(results(0),ESOutput)
        End Function
        
        ''' <summary>
        ''' Starts the call with no state object; the outcome arrives only through
        ''' CheckInformationCompleted.
        ''' </summary>
        Public Overloads Sub CheckInformationAsync(ByVal oLorleVik As ESInput)
            Me.CheckInformationAsync(oLorleVik, Nothing)
        End Sub
        
        Public Overloads Sub CheckInformationAsync(ByVal oLorleVik As ESInput, ByVal userstate As Object)
            ' Lazy creation keeps one delegate per client for this operation instead of allocating
            ' a new one on every call.
            If (Me.CheckInformationOperationCompleted Is Nothing) Then
                Me.CheckInformationOperationCompleted = AddressOf Me.OnCheckInformationOperationCompleted
            End If
            ' Returns at once. When the call ends, the base protocol invokes the callback below
            ' with an InvokeCompletedEventArgs carrying the results array, any error, the
            ' cancelled flag and the userstate passed here, which lets a handler tell concurrent
            ' calls apart.
            Me.InvokeAsync("CheckInformation", New Object() {oLorleVik}, Me.CheckInformationOperationCompleted, userstate)
        End Sub
        
        ''' <summary>
        ''' Runs once per finished asynchronous call and turns the protocol's generic completion
        ''' data into the typed event args.
        ''' </summary>
        Private Sub OnCheckInformationOperationCompleted(ByVal arg As Object)
            ' CheckInformationCompletedEvent is the hidden backing field Visual Basic creates for
            ' the event; when no handler is attached, the outcome, including any error, is dropped
            ' without notice.
            If (Not (Me.CheckInformationCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CheckInformationCompleted(Me, New CheckInformationCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Follows the same pattern as CheckInformation, but takes a VersionInfo and returns an
        ''' ES_ReturnInfo; its asynchronous pair and callback below follow the same steps.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/IESInfo/GetVersionText", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetVersionText(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal oCompanyInput As VersionInfo) As <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ES_ReturnInfo
            Dim results() As Object = Me.Invoke("GetVersionText", New Object() {oCompanyInput})
            Return CType(results(0),ES_ReturnInfo)
        End Function
        
        Public Overloads Sub GetVersionTextAsync(ByVal oCompanyInput As VersionInfo)
            Me.GetVersionTextAsync(oCompanyInput, Nothing)
        End Sub
        
        Public Overloads Sub GetVersionTextAsync(ByVal oCompanyInput As VersionInfo, ByVal userstate As Object)
            If (Me.GetVersionTextOperationCompleted Is Nothing) Then
                Me.GetVersionTextOperationCompleted = AddressOf Me.OnGetVersionTextOperationCompleted
            End If
            Me.InvokeAsync("GetVersionText", New Object() {oCompanyInput}, Me.GetVersionTextOperationCompleted, userstate)
        End Sub
        
        Private Sub OnGetVersionTextOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetVersionTextCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetVersionTextCompleted(Me, New GetVersionTextCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Shares its return type with GetVersionText but sends a CompanyInput, so on the wire the
        ''' two differ in action, request element and argument type.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/IESInfo/GetRenewalText", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetRenewalText(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal oCompanyInput As CompanyInput) As <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ES_ReturnInfo
            Dim results() As Object = Me.Invoke("GetRenewalText", New Object() {oCompanyInput})
            Return CType(results(0),ES_ReturnInfo)
        End Function
        
        Public Overloads Sub GetRenewalTextAsync(ByVal oCompanyInput As CompanyInput)
            Me.GetRenewalTextAsync(oCompanyInput, Nothing)
        End Sub
        
        Public Overloads Sub GetRenewalTextAsync(ByVal oCompanyInput As CompanyInput, ByVal userstate As Object)
            If (Me.GetRenewalTextOperationCompleted Is Nothing) Then
                Me.GetRenewalTextOperationCompleted = AddressOf Me.OnGetRenewalTextOperationCompleted
            End If
            Me.InvokeAsync("GetRenewalText", New Object() {oCompanyInput}, Me.GetRenewalTextOperationCompleted, userstate)
        End Sub
        
        Private Sub OnGetRenewalTextOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetRenewalTextCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetRenewalTextCompleted(Me, New GetRenewalTextCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns a bare string rather than a structured type; a nil response gives Nothing, as
        ''' does the asynchronous Result.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/IESInfo/ProductCheck", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ProductCheck(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal oCompanyInput As CompanyInput) As <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> String
            Dim results() As Object = Me.Invoke("ProductCheck", New Object() {oCompanyInput})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub ProductCheckAsync(ByVal oCompanyInput As CompanyInput)
            Me.ProductCheckAsync(oCompanyInput, Nothing)
        End Sub
        
        Public Overloads Sub ProductCheckAsync(ByVal oCompanyInput As CompanyInput, ByVal userstate As Object)
            If (Me.ProductCheckOperationCompleted Is Nothing) Then
                Me.ProductCheckOperationCompleted = AddressOf Me.OnProductCheckOperationCompleted
            End If
            Me.InvokeAsync("ProductCheck", New Object() {oCompanyInput}, Me.ProductCheckOperationCompleted, userstate)
        End Sub
        
        Private Sub OnProductCheckOperationCompleted(ByVal arg As Object)
            If (Not (Me.ProductCheckCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ProductCheckCompleted(Me, New ProductCheckCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes the same CompanyInput as ProductCheck and GetRenewalText and, like ProductCheck,
        ''' returns a string; its asynchronous outcome flows through ValidLKCompleted.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/IESInfo/ValidLK", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ValidLK(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal oCompanyInput As CompanyInput) As <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> String
            Dim results() As Object = Me.Invoke("ValidLK", New Object() {oCompanyInput})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub ValidLKAsync(ByVal oCompanyInput As CompanyInput)
            Me.ValidLKAsync(oCompanyInput, Nothing)
        End Sub
        
        Public Overloads Sub ValidLKAsync(ByVal oCompanyInput As CompanyInput, ByVal userstate As Object)
            If (Me.ValidLKOperationCompleted Is Nothing) Then
                Me.ValidLKOperationCompleted = AddressOf Me.OnValidLKOperationCompleted
            End If
            Me.InvokeAsync("ValidLK", New Object() {oCompanyInput}, Me.ValidLKOperationCompleted, userstate)
        End Sub
        
        Private Sub OnValidLKOperationCompleted(ByVal arg As Object)
            If (Not (Me.ValidLKCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ValidLKCompleted(Me, New ValidLKCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancellation is matched by the userstate object given to the Async call, so calls
        ''' started through the one-argument overloads carry Nothing as their state.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userstate As Object)
            MyBase.CancelAsync(userstate)
        End Sub
        
        ''' <summary>
        ''' Treats an address as a local development server only when its host is localhost, in any
        ''' letter case, and its port is 1024 or higher.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing or an empty string counts as not local, so the check is harmless before any
            ' endpoint is set.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed address throws UriFormatException here, which propagates out
            ' of the Url setter or the constructor.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Request for CheckInformation, carrying every field that CompanyInput and VersionInfo carry
    ''' between them. The XmlType namespace must match the service's data contract namespace, or
    ''' elements are not matched to its members. Properties are declared in alphabetical order,
    ''' which XmlSerializer follows when writing; this matches the default member order of data
    ''' contract serialization.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3394.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.datacontract.org/2004/07/RalratoInfo")>  _
    Public Class ESInput
        
        Private cMConsoleIDField As String
        
        Private companyNameField As String
        
        Private lkField As String
        
        Private productField As String
        
        Private ringCodeField As String
        
        Private versionField As String
        
        ''' <summary>
        ''' Every string property here is IsNullable, so Nothing is written as an element marked
        ''' xsi:nil rather than left out.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property CMConsoleID() As String
            Get
                Return Me.cMConsoleIDField
            End Get
            Set
                Me.cMConsoleIDField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property CompanyName() As String
            Get
                Return Me.companyNameField
            End Get
            Set
                Me.companyNameField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property LK() As String
            Get
                Return Me.lkField
            End Get
            Set
                Me.lkField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Product() As String
            Get
                Return Me.productField
            End Get
            Set
                Me.productField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property RingCode() As String
            Get
                Return Me.ringCodeField
            End Get
            Set
                Me.ringCodeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Version() As String
            Get
                Return Me.versionField
            End Get
            Set
                Me.versionField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Request for GetRenewalText, ProductCheck and ValidLK; a subset of ESInput's fields under the
    ''' same names and namespace, also in alphabetical order.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3394.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.datacontract.org/2004/07/RalratoInfo")>  _
    Public Class CompanyInput
        
        Private companyNameField As String
        
        Private lkField As String
        
        Private productField As String
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property CompanyName() As String
            Get
                Return Me.companyNameField
            End Get
            Set
                Me.companyNameField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property LK() As String
            Get
                Return Me.lkField
            End Get
            Set
                Me.lkField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Product() As String
            Get
                Return Me.productField
            End Get
            Set
                Me.productField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Response of GetVersionText and GetRenewalText; any field the reply omits or sends as nil
    ''' stays Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3394.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.datacontract.org/2004/07/RalratoInfo")>  _
    Public Class ES_ReturnInfo
        
        Private descriptionField As String
        
        Private textField As String
        
        Private titleField As String
        
        Private uRLField As String
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Text() As String
            Get
                Return Me.textField
            End Get
            Set
                Me.textField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Title() As String
            Get
                Return Me.titleField
            End Get
            Set
                Me.titleField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property URL() As String
            Get
                Return Me.uRLField
            End Get
            Set
                Me.uRLField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Request for GetVersionText; it shares Product, RingCode and Version with ESInput.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3394.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.datacontract.org/2004/07/RalratoInfo")>  _
    Public Class VersionInfo
        
        Private productField As String
        
        Private ringCodeField As String
        
        Private versionField As String
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Product() As String
            Get
                Return Me.productField
            End Get
            Set
                Me.productField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property RingCode() As String
            Get
                Return Me.ringCodeField
            End Get
            Set
                Me.ringCodeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property Version() As String
            Get
                Return Me.versionField
            End Get
            Set
                Me.versionField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Response of CheckInformation, with two nullable strings and one Boolean whose presence is
    ''' tracked separately.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3394.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.datacontract.org/2004/07/RalratoInfo")>  _
    Public Class ESOutput
        
        Private lKExpiryField As String
        
        Private lKTypeField As String
        
        ''' <summary>
        ''' Unlike the strings, a Boolean has no Nothing state, so whether the value was present is
        ''' carried by the companion Specified flag below.
        ''' </summary>
        Private popUpRequiredField As Boolean
        
        Private popUpRequiredFieldSpecified As Boolean
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property LKExpiry() As String
            Get
                Return Me.lKExpiryField
            End Get
            Set
                Me.lKExpiryField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property LKType() As String
            Get
                Return Me.lKTypeField
            End Get
            Set
                Me.lKTypeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Lacking IsNullable, it is written only when PopUpRequiredSpecified is True. Example:
        ''' after reading a reply with no such element, PopUpRequired is False and
        ''' PopUpRequiredSpecified is False, so only the flag separates a missing value from a real
        ''' False.
        ''' </summary>
        Public Property PopUpRequired() As Boolean
            Get
                Return Me.popUpRequiredField
            End Get
            Set
                Me.popUpRequiredField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlSerializer recognizes the pattern of a member name plus Specified: on reading, it
        ''' sets this to True when the element is present; on writing, it leaves the element out
        ''' unless this is True. XmlIgnore keeps the flag itself off the wire.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property PopUpRequiredSpecified() As Boolean
            Get
                Return Me.popUpRequiredFieldSpecified
            End Get
            Set
                Me.popUpRequiredFieldSpecified = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Typed event data for CheckInformationCompleted; the four args classes below have the same
    ''' shape and differ only in the type Result casts to.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CheckInformationCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The raw results array from the protocol, holding the return value at index zero when the
        ''' call succeeded.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so code outside this assembly cannot build it; in the shown code only the
        ''' client's completion callback creates it.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userstate As Object)
            MyBase.New(exception, cancelled, userstate)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Checks the outcome before casting. Reading it after a failed call throws
        ''' TargetInvocationException wrapping the error, and after a cancelled call throws
        ''' InvalidOperationException, so handlers should test Error and Cancelled first.
        ''' </summary>
        Public ReadOnly Property Result() As ESOutput
            Get
                Me.RaiseExceptionIfNecessary
                ' Reached only for a successful call; a nil reply yields Nothing.
                Return CType(Me.results(0),ESOutput)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Event data for GetVersionTextCompleted, whose Result casts to ES_ReturnInfo under the same
    ''' rethrow rules.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetVersionTextCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userstate As Object)
            MyBase.New(exception, cancelled, userstate)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As ES_ReturnInfo
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ES_ReturnInfo)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Identical in shape to GetVersionTextCompletedEventArgs but kept as its own type, so each
    ''' completion event has a distinct args class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetRenewalTextCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userstate As Object)
            MyBase.New(exception, cancelled, userstate)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As ES_ReturnInfo
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ES_ReturnInfo)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Event data for ProductCheckCompleted; Result is a string and follows the same rethrow rules
    ''' on error or cancellation.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ProductCheckCompletedEventArgs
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
    ''' Event data for ValidLKCompleted; Result also casts to string and throws when the call failed
    ''' or was cancelled.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ValidLKCompletedEventArgs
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
    
End Namespace
