Option Strict On
Option Explicit On

Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ReportService2010

    ''' <summary>
    ''' SOAP client for the Reporting Services 2010 endpoint (ReportService2010.asmx), holding the
    ''' operations the setup and the uninstaller call. Compiled into both programs, so the address
    ''' setting is read by its generated name, &lt;RootNamespace&gt;_ReportService2010_ReportingService2010.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ReportingService2010Soap", [Namespace]:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(DataSourceDefinitionOrReference))>  _
    Public Class ReportingService2010
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public Sub New()
            MyBase.New
            Me.Url = CType(My.MySettings.Default(GetType(ReportingService2010).Namespace.Replace(".", "_") & "_ReportingService2010"), String)
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer/GetSystemPermissions", RequestNamespace:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer", ResponseNamespace:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetSystemPermissions() As <System.Xml.Serialization.XmlArrayAttribute("Permissions"), System.Xml.Serialization.XmlArrayItemAttribute("Operation")> String()
            Dim results() As Object = Me.Invoke("GetSystemPermissions", New Object(-1) {})
            Return CType(results(0),String())
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer/ListChildren", RequestNamespace:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer", ResponseNamespace:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ListChildren(ByVal ItemPath As String, ByVal Recursive As Boolean) As <System.Xml.Serialization.XmlArrayAttribute("CatalogItems")> CatalogItem()
            Dim results() As Object = Me.Invoke("ListChildren", New Object() {ItemPath, Recursive})
            Return CType(results(0),CatalogItem())
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer/CreateFolder", RequestNamespace:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer", ResponseNamespace:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CreateFolder(ByVal Folder As String, ByVal Parent As String, ByVal Properties() As [Property]) As <System.Xml.Serialization.XmlElementAttribute("ItemInfo")> CatalogItem
            Dim results() As Object = Me.Invoke("CreateFolder", New Object() {Folder, Parent, Properties})
            Return CType(results(0),CatalogItem)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer/DeleteItem", RequestNamespace:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer", ResponseNamespace:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub DeleteItem(ByVal ItemPath As String)
            Me.Invoke("DeleteItem", New Object() {ItemPath})
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer/CreateCatalogItem", RequestNamespace:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer", ResponseNamespace:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CreateCatalogItem(ByVal ItemType As String, ByVal Name As String, ByVal Parent As String, ByVal Overwrite As Boolean, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal Definition() As Byte, ByVal Properties() As [Property], <System.Runtime.InteropServices.OutAttribute()> ByRef Warnings() As Warning) As <System.Xml.Serialization.XmlElementAttribute("ItemInfo")> CatalogItem
            Dim results() As Object = Me.Invoke("CreateCatalogItem", New Object() {ItemType, Name, Parent, Overwrite, Definition, Properties})
            Warnings = CType(results(1),Warning())
            Return CType(results(0),CatalogItem)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer/GetItemDataSources", RequestNamespace:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer", ResponseNamespace:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetItemDataSources(ByVal ItemPath As String) As <System.Xml.Serialization.XmlArrayAttribute("DataSources")> DataSource()
            Dim results() As Object = Me.Invoke("GetItemDataSources", New Object() {ItemPath})
            Return CType(results(0),DataSource())
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer/SetItemDataSources", RequestNamespace:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer", ResponseNamespace:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub SetItemDataSources(ByVal ItemPath As String, ByVal DataSources() As DataSource)
            Me.Invoke("SetItemDataSources", New Object() {ItemPath, DataSources})
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer/SetProperties", RequestNamespace:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer", ResponseNamespace:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub SetProperties(ByVal ItemPath As String, ByVal Properties() As [Property])
            Me.Invoke("SetProperties", New Object() {ItemPath, Properties})
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer/SetItemParameters", RequestNamespace:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer", ResponseNamespace:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub SetItemParameters(ByVal ItemPath As String, ByVal Parameters() As ItemParameter)
            Me.Invoke("SetItemParameters", New Object() {ItemPath, Parameters})
        End Sub
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3394.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer")>  _
    Public Class CatalogItem
        Public ID As String
        Public Name As String
        Public Path As String
        Public TypeName As String
        Public Description As String
        Public Hidden As Boolean
        <System.Xml.Serialization.XmlIgnoreAttribute()> Public HiddenSpecified As Boolean
        Public CreationDate As Date
        <System.Xml.Serialization.XmlIgnoreAttribute()> Public CreationDateSpecified As Boolean
        Public ModifiedDate As Date
        <System.Xml.Serialization.XmlIgnoreAttribute()> Public ModifiedDateSpecified As Boolean
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3394.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer")>  _
    Public Class [Property]
        Public Name As String
        Public Value As String
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3394.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer")>  _
    Public Class Warning
        Public Code As String
        Public Severity As String
        Public ObjectName As String
        Public ObjectType As String
        Public Message As String
    End Class

    ''' <summary>
    ''' A report's data source: its Item is an embedded definition, a reference to a shared data
    ''' source, or (when the reference points nowhere) an invalid reference.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3394.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer")>  _
    Public Class DataSource
        Public Name As String
        <System.Xml.Serialization.XmlElementAttribute("DataSourceDefinition", GetType(DataSourceDefinition)),  _
         System.Xml.Serialization.XmlElementAttribute("DataSourceReference", GetType(DataSourceReference)),  _
         System.Xml.Serialization.XmlElementAttribute("InvalidDataSourceReference", GetType(InvalidDataSourceReference))>  _
        Public Item As DataSourceDefinitionOrReference
    End Class

    '''<remarks/>
    <System.Xml.Serialization.XmlIncludeAttribute(GetType(InvalidDataSourceReference)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(DataSourceReference)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(DataSourceDefinition)),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3394.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer")>  _
    Public Class DataSourceDefinitionOrReference
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3394.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer")>  _
    Public Class DataSourceDefinition
        Inherits DataSourceDefinitionOrReference
        Public Extension As String
        Public ConnectString As String
        Public CredentialRetrieval As CredentialRetrievalEnum
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3394.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer")>  _
    Public Class DataSourceReference
        Inherits DataSourceDefinitionOrReference
        Public Reference As String
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3394.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer")>  _
    Public Class InvalidDataSourceReference
        Inherits DataSourceDefinitionOrReference
    End Class

    ''' <summary>
    ''' A report parameter. PromptUser is always sent, so a False set by the caller reaches the
    ''' server.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3394.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer")>  _
    Public Class ItemParameter
        Public Name As String
        Public ParameterTypeName As String
        Public Prompt As String
        Public PromptUser As Boolean
        <System.Xml.Serialization.XmlArrayItemAttribute("Value")> Public DefaultValues() As String
    End Class

    ' Completion data for the asynchronous calls whose handlers Reference.vb declares.
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CreateCatalogItemCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As CatalogItem
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),CatalogItem)
            End Get
        End Property

        Public ReadOnly Property Warnings() As Warning()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),Warning())
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Class CreateFolderCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As CatalogItem
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),CatalogItem)
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Class CreateDataSourceCompletedEventArgs
        Inherits CreateFolderCompletedEventArgs

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Completion data of the calls that return a String (an ID) and possibly warnings.
    ''' </summary>
    Public Class StringResultCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property

        Public ReadOnly Property Warnings() As Warning()
            Get
                Me.RaiseExceptionIfNecessary
                If Me.results.Length < 2 Then Return Nothing
                Return CType(Me.results(1),Warning())
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Class CreateReportEditSessionCompletedEventArgs
        Inherits StringResultCompletedEventArgs
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    '''<remarks/>
    Public Class CreateCacheRefreshPlanCompletedEventArgs
        Inherits StringResultCompletedEventArgs
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    '''<remarks/>
    Public Class CreateDataDrivenSubscriptionCompletedEventArgs
        Inherits StringResultCompletedEventArgs
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    '''<remarks/>
    Public Class CreateItemHistorySnapshotCompletedEventArgs
        Inherits StringResultCompletedEventArgs
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    '''<remarks/>
    Public Class CreateScheduleCompletedEventArgs
        Inherits StringResultCompletedEventArgs
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    '''<remarks/>
    Public Class CreateSubscriptionCompletedEventArgs
        Inherits StringResultCompletedEventArgs
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    '''<remarks/>
    Public Class CancelJobCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
End Namespace
