' A SOAP client proxy for a remote service that exposes two string-returning operations, TraerURL
' and TraerProtocolo, each taking a point identifier and a password. Every operation has a
' blocking form and a Begin/End pair, all routed through the inherited Invoke, BeginInvoke and
' EndInvoke of SoapHttpClientProtocol. The only state they share is the inherited Url and
' connection settings, which must be set before any call.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MxWs_Protocolo
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="MxWs_ProtocoloSoap", [Namespace]:="http://tempuri.org/MxBioSign/MxWs_Protocolo")>  _
    Public Class MxWs_Protocolo
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' The default endpoint is the local machine, so callers aiming at another server must
            ' assign Url after construction and before the first call.
            Me.Url = "http://localhost/MxBioSign/WebService/MxWs_Protocolo.asmx"
        End Sub
        
        ''' <summary>
        ''' Literal, Wrapped style sends IdPunto and PassAsmx as child elements of a TraerURL
        ''' element, so these names and namespaces must match the service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_Protocolo/TraerURL", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_Protocolo", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_Protocolo", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TraerURL(ByVal IdPunto As String, ByVal PassAsmx As String) As String
            ' The name passed to Invoke selects this method's SOAP metadata, and the array order
            ' must follow the parameter order; server or network failures surface as exceptions
            ' from Invoke.
            Dim results() As Object = Me.Invoke("TraerURL", New Object() {IdPunto, PassAsmx})
            ' The single return value is element 0, and a nil response yields Nothing.
            Return CType(results(0),String)
        End Function
        
        Public Function BeginTraerURL(ByVal IdPunto As String, ByVal PassAsmx As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The returned IAsyncResult must later be handed to EndTraerURL to obtain the string
            ' or any error.
            Return Me.BeginInvoke("TraerURL", New Object() {IdPunto, PassAsmx}, callback, asyncState)
        End Function
        
        Public Function EndTraerURL(ByVal asyncResult As System.IAsyncResult) As String
            ' EndInvoke waits if the call has not finished and rethrows any failure from the call.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_Protocolo/TraerProtocolo", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_Protocolo", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_Protocolo", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TraerProtocolo(ByVal IdPunto As String, ByVal PassAsmx As String) As String
            Dim results() As Object = Me.Invoke("TraerProtocolo", New Object() {IdPunto, PassAsmx})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginTraerProtocolo(ByVal IdPunto As String, ByVal PassAsmx As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("TraerProtocolo", New Object() {IdPunto, PassAsmx}, callback, asyncState)
        End Function
        
        Public Function EndTraerProtocolo(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
    End Class
End Namespace
