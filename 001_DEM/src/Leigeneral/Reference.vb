Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Leigeneral
    
    ''' <summary>
    ''' Client proxy for the Service1Soap binding of the file and task service, with the
    ''' operations DEM calls.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Service1Soap", [Namespace]:="http://tempuri.org/")>  _
    Public Class Service1
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' Each proxy instance takes its endpoint from the DEM_Leigeneral_Service1 application
            ' setting, so moving the file and task service to another host means changing
            ' configuration, not code.
            Me.Url = Global.DEM.My.MySettings.Default.DEM_Leigeneral_Service1
        End Sub
        
        ''' <summary>
        ''' Invoke builds a document/literal request wrapped in a GetFile element of the tempuri.org
        ''' namespace, as this attribute sets. A SOAP fault from the server comes back as a
        ''' SoapException, which CopyFileFromServerToDisk in Manager catches and turns into the
        ''' error text it returns.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetFile", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetFile(ByVal AFileName As String) As System.Xml.XmlNode
            Dim results() As Object = Me.Invoke("GetFile", New Object() {AFileName})
            ' The XmlNode is the content of the GetFileResult element. SendFiles.GetFiles takes
            ' the File elements at or below the node it gets, so this node can be handed over as
            ' it is.
            Return CType(results(0),System.Xml.XmlNode)
        End Function
        
        ''' <summary>
        ''' The byte array travels as base64 text in the AContent element, as the XmlElement
        ''' attribute on the parameter declares.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SaveFile", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SaveFile(ByVal AFileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal AContent() As Byte) As Boolean
            Dim results() As Object = Me.Invoke("SaveFile", New Object() {AFileName, AContent})
            ' Invoke puts the return value at index 0. A fault raises a SoapException, so False
            ' comes only from the service's own answer.
            Return CType(results(0),Boolean)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AddTask", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AddTask(ByVal AScenarioID As Integer, ByVal AUserID As Integer, ByVal AParameters() As String, ByVal ATaskType As Integer, ByVal APriority As Integer, ByVal AModelServer As Integer, ByRef ATaskID As Integer) As String
            ' The ByRef task id comes back at index 1, after the return value.
            Dim results() As Object = Me.Invoke("AddTask", New Object() {AScenarioID, AUserID, AParameters, ATaskType, APriority, AModelServer, ATaskID})
            ' Because ATaskID is ByRef, its incoming value is also sent in the request. This line
            ' then overwrites it with the id the service returned.
            ATaskID = CType(results(1),Integer)
            Return CType(results(0),String)
        End Function
    End Class
End Namespace
