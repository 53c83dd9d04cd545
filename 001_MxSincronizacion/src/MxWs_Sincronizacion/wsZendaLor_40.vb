Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace MxWs_Sincronizacion

    ''' <summary>
    ''' Proxy of the service that gives the point the client's tables in fragments.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="wsZendaLor_40Soap", [Namespace]:="http://tempuri.org/MxBioSign/wsZendaLor_40"), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class wsZendaLor_40
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Inicio: the number of fragments of each table changed since Desde (FRAGMENTOS) and the
        ''' server's date (SERVIDOR). Fragmentacion: fragment number Fragmento of Tabla.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsZendaLor_40/MxBioSign_Sincronizacion", RequestNamespace:="http://tempuri.org/MxBioSign/wsZendaLor_40", ResponseNamespace:="http://tempuri.org/MxBioSign/wsZendaLor_40", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function MxBioSign_Sincronizacion(ByVal Operacion As Operaciones, ByVal Tabla As String, ByVal Fragmento As Integer, ByVal Desde As Date, ByVal Numero_Punto As Long, ByVal Clave_Punto As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("MxBioSign_Sincronizacion", New Object() {Operacion, Tabla, Fragmento, Desde, Numero_Punto, Clave_Punto})
            Return CType(results(0), Byte())
        End Function

    End Class

End Namespace
