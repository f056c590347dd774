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
     System.Web.Services.WebServiceBindingAttribute(Name:="ReportingService2010Soap", [Namespace]:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer")>  _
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

    ''' <summary>
    ''' The item a call returns; the callers read none of its fields.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3394.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer")>  _
    Public Class CatalogItem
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
        Public Message As String
    End Class

    ''' <summary>
    ''' A report's data source as the callers set it: a reference to a shared data source.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3394.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer")>  _
    Public Class DataSource
        Public Name As String
        <System.Xml.Serialization.XmlElementAttribute("DataSourceReference")> Public Item As DataSourceReference
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3394.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer")>  _
    Public Class DataSourceReference
        Public Reference As String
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
        Public Prompt As String
        Public PromptUser As Boolean
        <System.Xml.Serialization.XmlArrayItemAttribute("Value")> Public DefaultValues() As String
    End Class

    ' Completion data of the asynchronous calls whose handlers Reference.vb declares; this proxy makes no such calls.
    Public Class CreateReportEditSessionCompletedEventArgs
        Inherits System.EventArgs
    End Class

    Public Class CreateCacheRefreshPlanCompletedEventArgs
        Inherits System.EventArgs
    End Class

    Public Class CreateCatalogItemCompletedEventArgs
        Inherits System.EventArgs
    End Class

    Public Class CancelJobCompletedEventArgs
        Inherits System.EventArgs
    End Class

    Public Class CreateDataDrivenSubscriptionCompletedEventArgs
        Inherits System.EventArgs
    End Class

    Public Class CreateDataSourceCompletedEventArgs
        Inherits System.EventArgs
    End Class

    Public Class CreateFolderCompletedEventArgs
        Inherits System.EventArgs
    End Class

    Public Class CreateItemHistorySnapshotCompletedEventArgs
        Inherits System.EventArgs
    End Class

    Public Class CreateScheduleCompletedEventArgs
        Inherits System.EventArgs
    End Class

    Public Class CreateSubscriptionCompletedEventArgs
        Inherits System.EventArgs
    End Class
End Namespace
