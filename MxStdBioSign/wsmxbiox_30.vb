Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace MxStdBioSign

    ''' <summary>
    ''' Proxy of the server's login service, which checks a supervisor's RUT and key.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="wsmxbiox_30Soap", [Namespace]:="http://tempuri.org/MxBioSign/wsmxbiox_30"), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class wsmxbiox_30
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' The answer is a compressed data set with one row (ID_PERFIL, ID_SUCURSAL) for a valid
        ''' user, and no row otherwise.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsmxbiox_30/Validar_Usuario", RequestNamespace:="http://tempuri.org/MxBioSign/wsmxbiox_30", ResponseNamespace:="http://tempuri.org/MxBioSign/wsmxbiox_30", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function Validar_Usuario(ByVal IdCliente As Long, ByVal Rut As String, ByVal Clave As String, ByVal IdPunto As String, ByVal PassPunto As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("Validar_Usuario", New Object() {IdCliente, Rut, Clave, IdPunto, PassPunto})
            Return CType(results(0), Byte())
        End Function

    End Class

End Namespace
