Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Peltaro
    
    ''' <summary>
    ''' Client proxy for the Service1Soap binding of the mail service, with the operation DEM
    ''' calls.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Service1Soap", [Namespace]:="http://tempuri.org/")>  _
    Public Class Service1
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' The endpoint comes from the DEM_Peltaro_Service1 application setting, which is
            ' separate from the file and task service's setting, so the two services can run on
            ' different hosts.
            Me.Url = Global.DEM.My.MySettings.Default.DEM_Peltaro_Service1
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SendMailByTalraLioForBRIVALIO", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SendMailByTalraLioForBRIVALIO(ByVal AToEmailAddress As String, ByVal AMessage As String, ByVal ASubject As String) As String
            ' Invoke maps this array onto the method's parameters by position, so its order has to
            ' stay address, message, subject, as in the signature.
            Dim results() As Object = Me.Invoke("SendMailByTalraLioForBRIVALIO", New Object() {AToEmailAddress, AMessage, ASubject})
            ' With no ByRef parameters, the response holds only the result string at index 0. A
            ' server fault raises a SoapException instead, so a caller that wants to go on must
            ' catch it.
            Return CType(results(0),String)
        End Function
    End Class
End Namespace
