Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace wsZendaLor

    ''' <summary>
    ''' Proxy of the service that takes the point's punches and gives them back.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="wsZendaLor_30Soap", [Namespace]:="http://tempuri.org/MxBioSign/wsZendaLor_30"), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class wsZendaLor_30
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' The point's punches (of one person, or all with 0) as the point keeps them, with
        ''' ID_SERVIDOR, as a compressed data set.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsZendaLor_30/MxBioSign_BajaRegistro", RequestNamespace:="http://tempuri.org/MxBioSign/wsZendaLor_30", ResponseNamespace:="http://tempuri.org/MxBioSign/wsZendaLor_30", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function MxBioSign_BajaRegistro(ByVal Id_Persona As Long, ByVal Id_Sucursal As Long, ByVal Id_Cliente As Long, ByVal Numero_Punto As Long, ByVal Clave_Punto As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("MxBioSign_BajaRegistro", New Object() {Id_Persona, Id_Sucursal, Id_Cliente, Numero_Punto, Clave_Punto})
            Return CType(results(0), Byte())
        End Function

        ''' <summary>
        ''' Inicio: the server's date (table SERVIDOR). Transaccion: stores the punches sent as a
        ''' compressed data set and answers each one's ID_SERVIDOR.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsZendaLor_30/MxBioSign_SubeRegistro", RequestNamespace:="http://tempuri.org/MxBioSign/wsZendaLor_30", ResponseNamespace:="http://tempuri.org/MxBioSign/wsZendaLor_30", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function MxBioSign_SubeRegistro(ByVal Operacion As Operaciones, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal Datos() As Byte, ByVal Numero_Punto As Long, ByVal Clave_Punto As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("MxBioSign_SubeRegistro", New Object() {Operacion, Datos, Numero_Punto, Clave_Punto})
            Return CType(results(0), Byte())
        End Function

    End Class

End Namespace
