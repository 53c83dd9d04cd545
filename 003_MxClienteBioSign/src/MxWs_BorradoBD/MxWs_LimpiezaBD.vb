Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace MxWs_BorradoBD

    ''' <summary>
    ''' Proxy of the server's service that asks a point to empty its database.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="MxWs_LimpiezaBDSoap", [Namespace]:="http://tempuri.org/MxBioSign/MxWs_LimpiezaBD"), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class MxWs_LimpiezaBD
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' True when the server asks the point to empty its database.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_LimpiezaBD/Flag_BorradoBD", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_LimpiezaBD", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_LimpiezaBD", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function Flag_BorradoBD(ByVal idCliente As Long, ByVal idPunto As Long) As Boolean
            ' Invoke sends a SOAP request to this proxy's Url, with the two ids as the operation's
            ' parameters in this order, and returns the reply's values in order. A network or SOAP
            ' fault reaches the caller as an exception, not as False.
            Dim results() As Object = Me.Invoke("Flag_BorradoBD", New Object() {idCliente, idPunto})
            ' The reply's only value is the service's Boolean answer; CType unboxes it.
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' Sets the point's wipe request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_LimpiezaBD/Cambiar_BorradoBD", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_LimpiezaBD", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_LimpiezaBD", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function Cambiar_BorradoBD(ByVal idCliente As Long, ByVal idPunto As Long, ByVal flag As Boolean) As Boolean
            ' The request has the same shape as Flag_BorradoBD, with flag as a third parameter
            ' holding the value the server is to store for this client and point.
            Dim results() As Object = Me.Invoke("Cambiar_BorradoBD", New Object() {idCliente, idPunto, flag})
            ' The Boolean comes back from the server unchanged; its meaning is decided there, and
            ' a failed call throws instead of returning a value.
            Return CType(results(0), Boolean)
        End Function

    End Class

End Namespace
