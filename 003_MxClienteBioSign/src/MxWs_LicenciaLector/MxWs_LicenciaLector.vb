' Client proxy for a remote SOAP service with two operations, TraerLicencia and TraeClientePunto.
' Both take a password and a point id, in that order. TraerLicencia returns raw bytes and
' TraeClientePunto returns a 64-bit number. Each operation has a blocking form and a Begin/End
' pair, and all of them run through the inherited Invoke, BeginInvoke and EndInvoke against the
' address held in Url.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MxWs_LicenciaLector

    <System.Web.Services.WebServiceBindingAttribute(Name:="MxWs_LicenciaLectorSoap", [Namespace]:="http://tempuri.org/MxBioSign/MxWs_LicenciaLector"), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class MxWs_LicenciaLector
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public Sub New()
            MyBase.New
            ' Unlike the other clients in this program, the default endpoint here is the local
            ' machine. Callers must therefore assign Url unless the service runs on the same host.
            Me.Url = "http://localhost/MxBioSign/WebService/MxWs_LicenciaLector.asmx"
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_LicenciaLector/TraerLicencia", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_LicenciaLector", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_LicenciaLector", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function TraerLicencia(ByVal PassAsmx As String, ByVal IdPunto As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The argument order here is password first, then point id, which is the reverse of
            ' the idPunto, passPunto order used by the other clients. Swapping them would send
            ' each value under the wrong element.
            Dim results() As Object = Me.Invoke("TraerLicencia", New Object() {PassAsmx, IdPunto})
            Return CType(results(0), Byte())
        End Function

        Public Function BeginTraerLicencia(ByVal PassAsmx As String, ByVal IdPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("TraerLicencia", New Object() {PassAsmx, IdPunto}, callback, asyncState)
        End Function

        Public Function EndTraerLicencia(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), Byte())
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_LicenciaLector/TraeClientePunto", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_LicenciaLector", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_LicenciaLector", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function TraeClientePunto(ByVal PassAsmx As String, ByVal IdPunto As String) As Long
            Dim results() As Object = Me.Invoke("TraeClientePunto", New Object() {PassAsmx, IdPunto})
            ' The reply is mapped from xs:long, and CType unboxes it. A SOAP fault raises an
            ' exception rather than returning a value.
            Return CType(results(0), Long)
        End Function

        Public Function BeginTraeClientePunto(ByVal PassAsmx As String, ByVal IdPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The string passed to BeginInvoke must equal the name of the synchronous method,
            ' because the serialization metadata is read from that method's attributes.
            Return Me.BeginInvoke("TraeClientePunto", New Object() {PassAsmx, IdPunto}, callback, asyncState)
        End Function

        Public Function EndTraeClientePunto(ByVal asyncResult As System.IAsyncResult) As Long
            ' EndInvoke waits for completion and rethrows any error from the call started by the
            ' matching Begin method.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), Long)
        End Function
    End Class

End Namespace
