Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace MxWs_SincroHuellas

    ''' <summary>
    ''' Proxy of the service that gives the templates of the fingerprints asked for.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="MxWs_SincroHuellasSoap", [Namespace]:="http://tempuri.org/MxBioSign/MxWs_SincroHuellas"), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class MxWs_SincroHuellas
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' ids is a comma list of MX03_ID; the answer is a compressed data set of their MX03_ID
        ''' and MX03_HUELLA.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_SincroHuellas/Sincro_Huellas", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_SincroHuellas", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_SincroHuellas", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function Sincro_Huellas(ByVal ids As String, ByVal idPunto As String, ByVal passPunto As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("Sincro_Huellas", New Object() {ids, idPunto, passPunto})
            Return CType(results(0), Byte())
        End Function

    End Class

End Namespace
