Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace MxUpdateBioSign

    ''' <summary>
    ''' Proxy of the server's version service: its clock and the client versions it publishes.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="MxWs_ActualizacionSoap", [Namespace]:="http://tempuri.org/MxBioSign/MxWs_Actualizacion"), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class MxWs_Actualizacion
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Invoke looks up the SOAP action and namespaces from this method's attribute by the name
        ''' it is given, so the string passed to Invoke must stay equal to the function's name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_Actualizacion/TraerFechaServidor", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_Actualizacion", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_Actualizacion", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function TraerFechaServidor() As Date
            ' New Object(-1) {} is an empty argument array, because the operation takes no
            ' parameters.
            Dim results() As Object = Me.Invoke("TraerFechaServidor", New Object(-1) {})
            ' results holds the single return element, already deserialized to the function's
            ' declared Date type, so the cast only unboxes it.
            Return CType(results(0), Date)
        End Function

        ''' <summary>
        ''' The newest version published for the point, "" when there is none.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_Actualizacion/TraerUltimaVersion", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_Actualizacion", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_Actualizacion", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function TraerUltimaVersion(ByVal IdPunto As String, ByVal PassPunto As String) As String
            ' Invoke pairs the array's values with the method's parameters by position, so the
            ' order here must match the parameter list.
            Dim results() As Object = Me.Invoke("TraerUltimaVersion", New Object() {IdPunto, PassPunto})
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' The return type's base64Binary attribute makes the package travel as base64 text in the
        ''' SOAP body; it is decoded to bytes before Invoke returns.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_Actualizacion/TraerPaquete", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_Actualizacion", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_Actualizacion", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function TraerPaquete(ByVal Version As String, ByVal IdPunto As String, ByVal PassPunto As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The version string can be the one TraerUltimaVersion returned, and the point's
            ' credentials are the same two values that call takes.
            Dim results() As Object = Me.Invoke("TraerPaquete", New Object() {Version, IdPunto, PassPunto})
            Return CType(results(0), Byte())
        End Function

    End Class

End Namespace
