' Wraps a remote SOAP service in a client class with five operations, each callable either by
' blocking or asynchronously. A blocking call sends its one argument and returns the response cast
' to the declared type. An async call sends the same request and later raises a matching Completed
' event through a cached private callback. The constructor reads the endpoint from the application
' settings, and the shadowed Url and UseDefaultCredentials properties share one flag. That flag
' decides whether moving away from a local endpoint switches default credentials off.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace LorleVik
    
    ''' <summary>
    ''' The binding attribute ties every operation to the same SOAP binding. Each method's
    ''' SoapDocumentMethod attribute supplies its action and wrapped literal message shape, so
    ''' renaming a method without keeping those values would break the wire contract.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="BasicHttpBinding_IESInfo", [Namespace]:="http://tempuri.org/")>  _
    Public Class BasicHttpBinding_IESInfo
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each of these five callback fields stays Nothing until the first async call of its
        ''' operation, then holds a delegate that is reused by every later call.
        ''' </summary>
        Private CheckInformationOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetVersionTextOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetRenewalTextOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ProductCheckOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ValidLKOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is True when the caller chose the credential setting, or the endpoint was not local
        ''' at construction. The Url setter then leaves credentials alone; only while it is False
        ''' can a URL change reset them.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' The assignment runs through the shadowed Url setter below, not straight into the
            ' base property.
            Me.Url = My.MySettings.Default.MidaTia_LorleVik_LorleVik
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Going through the shadowed property sets the flag to True, so the next line must
                ' run after it to clear the flag again.
                Me.UseDefaultCredentials = true
                ' Marks the credential choice as automatic, so later pointing Url at a non-local
                ' host switches default credentials back off.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local endpoint, the credential setting is treated as the caller's from
                ' the start, and URL changes never touch it.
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
                    ' This writes the base property directly so the explicit flag stays False; the
                    ' shadowed setter would mark it True.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any assignment, even of the current value, stops the Url setter from changing
                ' credentials afterward.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event CheckInformationCompleted As CheckInformationCompletedEventHandler
        
        '''<remarks/>
        Public Event GetVersionTextCompleted As GetVersionTextCompletedEventHandler
        
        '''<remarks/>
        Public Event GetRenewalTextCompleted As GetRenewalTextCompletedEventHandler
        
        '''<remarks/>
        Public Event ProductCheckCompleted As ProductCheckCompletedEventHandler
        
        '''<remarks/>
        Public Event ValidLKCompleted As ValidLKCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/IESInfo/CheckInformation", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckInformation(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal oLorleVik As ESInput) As <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ESOutput
            ' Invoke finds the operation by method name, serializes the argument array, and blocks
            ' until the response arrives. A SOAP fault surfaces as an exception here.
            Dim results() As Object = Me.Invoke("CheckInformation", New Object() {oLorleVik})
            ' The first result element is the return value, and a response of another type makes
            ' this cast throw.
            Return CType(results(0),ESOutput)
        End Function
        
        '''<remarks/>
        Public Overloads Sub CheckInformationAsync(ByVal oLorleVik As ESInput)
            Me.CheckInformationAsync(oLorleVik, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub CheckInformationAsync(ByVal oLorleVik As ESInput, ByVal userstate As Object)
            ' The delegate is created once per instance and reused, so concurrent calls share one
            ' callback and are told apart only by userstate.
            If (Me.CheckInformationOperationCompleted Is Nothing) Then
                Me.CheckInformationOperationCompleted = AddressOf Me.OnCheckInformationOperationCompleted
            End If
            ' The callback runs when the call finishes, fails or is cancelled, and receives an
            ' InvokeCompletedEventArgs holding the results, the error, the cancel flag and the
            ' userstate.
            Me.InvokeAsync("CheckInformation", New Object() {oLorleVik}, Me.CheckInformationOperationCompleted, userstate)
        End Sub
        
        Private Sub OnCheckInformationOperationCompleted(ByVal arg As Object)
            ' CheckInformationCompletedEvent is the hidden backing field Visual Basic creates for
            ' the event. When no handler is attached, the outcome, including any error, is
            ' dropped.
            If (Not (Me.CheckInformationCompletedEvent) Is Nothing) Then
                ' The cast holds because this method is only handed to InvokeAsync as its
                ' completion callback.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CheckInformationCompleted(Me, New CheckInformationCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/IESInfo/GetVersionText", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetVersionText(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal oCompanyInput As VersionInfo) As <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ES_ReturnInfo
            ' It follows the same blocking pattern as CheckInformation, returning the first result
            ' as ES_ReturnInfo.
            Dim results() As Object = Me.Invoke("GetVersionText", New Object() {oCompanyInput})
            Return CType(results(0),ES_ReturnInfo)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetVersionTextAsync(ByVal oCompanyInput As VersionInfo)
            Me.GetVersionTextAsync(oCompanyInput, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetVersionTextAsync(ByVal oCompanyInput As VersionInfo, ByVal userstate As Object)
            If (Me.GetVersionTextOperationCompleted Is Nothing) Then
                Me.GetVersionTextOperationCompleted = AddressOf Me.OnGetVersionTextOperationCompleted
            End If
            ' It passes the VersionInfo argument in a one-element array, matching the single
            ' wrapped parameter of the operation.
            Me.InvokeAsync("GetVersionText", New Object() {oCompanyInput}, Me.GetVersionTextOperationCompleted, userstate)
        End Sub
        
        Private Sub OnGetVersionTextOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetVersionTextCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetVersionTextCompleted(Me, New GetVersionTextCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/IESInfo/GetRenewalText", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetRenewalText(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal oCompanyInput As CompanyInput) As <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ES_ReturnInfo
            ' It takes a CompanyInput where GetVersionText takes a VersionInfo, but returns the
            ' same ES_ReturnInfo type.
            Dim results() As Object = Me.Invoke("GetRenewalText", New Object() {oCompanyInput})
            Return CType(results(0),ES_ReturnInfo)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetRenewalTextAsync(ByVal oCompanyInput As CompanyInput)
            Me.GetRenewalTextAsync(oCompanyInput, Nothing)
        End Sub
        
        '''<remarks/>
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
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/IESInfo/ProductCheck", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ProductCheck(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal oCompanyInput As CompanyInput) As <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> String
            ' The result is cast to String, so a nil response element yields Nothing rather than
            ' an exception.
            Dim results() As Object = Me.Invoke("ProductCheck", New Object() {oCompanyInput})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ProductCheckAsync(ByVal oCompanyInput As CompanyInput)
            Me.ProductCheckAsync(oCompanyInput, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ProductCheckAsync(ByVal oCompanyInput As CompanyInput, ByVal userstate As Object)
            If (Me.ProductCheckOperationCompleted Is Nothing) Then
                Me.ProductCheckOperationCompleted = AddressOf Me.OnProductCheckOperationCompleted
            End If
            ' It completes through OnProductCheckOperationCompleted, which raises
            ' ProductCheckCompleted only when a handler is attached.
            Me.InvokeAsync("ProductCheck", New Object() {oCompanyInput}, Me.ProductCheckOperationCompleted, userstate)
        End Sub
        
        Private Sub OnProductCheckOperationCompleted(ByVal arg As Object)
            If (Not (Me.ProductCheckCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ProductCheckCompleted(Me, New ProductCheckCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/IESInfo/ValidLK", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ValidLK(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal oCompanyInput As CompanyInput) As <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> String
            ' It has the same shape as ProductCheck, with the same argument type and a String
            ' result.
            Dim results() As Object = Me.Invoke("ValidLK", New Object() {oCompanyInput})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ValidLKAsync(ByVal oCompanyInput As CompanyInput)
            Me.ValidLKAsync(oCompanyInput, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ValidLKAsync(ByVal oCompanyInput As CompanyInput, ByVal userstate As Object)
            If (Me.ValidLKOperationCompleted Is Nothing) Then
                Me.ValidLKOperationCompleted = AddressOf Me.OnValidLKOperationCompleted
            End If
            Me.InvokeAsync("ValidLK", New Object() {oCompanyInput}, Me.ValidLKOperationCompleted, userstate)
        End Sub
        
        ''' <summary>
        ''' This is the last of the five completion callbacks and follows the same guard, cast and
        ''' raise steps as the others.
        ''' </summary>
        Private Sub OnValidLKOperationCompleted(ByVal arg As Object)
            If (Not (Me.ValidLKCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ValidLKCompleted(Me, New ValidLKCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userstate As Object)
            ' It cancels the pending async call started with this userstate. Calls started through
            ' the one-argument overloads carry Nothing as their state.
            MyBase.CancelAsync(userstate)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' A Nothing URL is treated as not local, so the constructor and setter checks pass
                ' without parsing.
                Return false
            End If
            ' A relative or malformed string makes this constructor throw, and the exception
            ' propagates out of the Url setter or the constructor.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            ' Any other host, or a port below 1024, is not local.
            Return false
        End Function
    End Class
    
End Namespace
