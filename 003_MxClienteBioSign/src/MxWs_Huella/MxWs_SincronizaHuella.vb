Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MxWs_Huella

    ''' <summary>
    ''' The class and namespace names differ from this file's folder name. The binding uses
    ''' MxWs_SincronizaHuella, and that is what the server matches.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="MxWs_SincronizaHuellaSoap", [Namespace]:="http://tempuri.org/MxBioSign/MxWs_SincronizaHuella"), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class MxWs_SincronizaHuella
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Besides running the base constructor, this sets the default endpoint; every call below
        ''' goes to whatever Url holds when the call is made, so a caller can assign another Url
        ''' after construction.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' The two literals join into one URL. Any split must add no spaces or separators.
            Me.Url = "http://servidor.example/BioSign/WebService/MxWs_SincronizaHu" & _
                "ella.asmx"
        End Sub

        ''' <summary>
        ''' Invoke maps these twelve values to the signature by position. The synchronous array and
        ''' the Begin variant must list them in exactly this order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_SincronizaHuella/Subir_Huella", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_SincronizaHuella", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_SincronizaHuella", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function Subir_Huella(ByVal idHuella As Double, ByVal idcliente As Double, ByVal idpersonal As Double, ByVal iddedo As Double, ByVal idcrc32 As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal huella() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal huellaBMP() As Byte, ByVal Resolucion As String, ByVal Actualiza As String, ByVal elimina As String, ByVal idPunto As String, ByVal passPunto As String) As Long
            ' Invoke looks up this method's SOAP attributes by the name "Subir_Huella" and
            ' serializes the array into one wrapped document-literal request element; the two byte
            ' arrays travel as base64 text because of their XmlElement attributes.
            Dim results() As Object = Me.Invoke("Subir_Huella", New Object() {idHuella, idcliente, idpersonal, iddedo, idcrc32, huella, huellaBMP, Resolucion, Actualiza, elimina, idPunto, passPunto})
            ' With the wrapped style the single return value comes back as element 0 of results; a
            ' SOAP fault raises an exception from Invoke, so this line runs only on a normal
            ' response.
            Return CType(results(0), Long)
        End Function

        ''' <summary>
        ''' Starts the same request without blocking; BeginInvoke reuses the attributes of the
        ''' synchronous Subir_Huella, found through the method-name string, so that string must
        ''' match the synchronous method's name exactly.
        ''' </summary>
        Public Function BeginSubir_Huella(ByVal idHuella As Double, ByVal idcliente As Double, ByVal idpersonal As Double, ByVal iddedo As Double, ByVal idcrc32 As String, ByVal huella() As Byte, ByVal huellaBMP() As Byte, ByVal Resolucion As String, ByVal Actualiza As String, ByVal elimina As String, ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Subir_Huella", New Object() {idHuella, idcliente, idpersonal, iddedo, idcrc32, huella, huellaBMP, Resolucion, Actualiza, elimina, idPunto, passPunto}, callback, asyncState)
        End Function

        Public Function EndSubir_Huella(ByVal asyncResult As System.IAsyncResult) As Long
            ' EndInvoke blocks until the reply arrives if it is still pending, and it must receive
            ' the IAsyncResult returned by BeginSubir_Huella, not one from another Begin call.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), Long)
        End Function

        ''' <summary>
        ''' Client id is declared Long here, while Subir_Huella sends idcliente as Double, so the
        ''' two requests carry it with different XML types.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_SincronizaHuella/String_Huellas", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_SincronizaHuella", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_SincronizaHuella", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function String_Huellas(ByVal Idpunto As String, ByVal Pass As String, ByVal IdCliente As Long) As String
            ' Values follow the signature order Idpunto, Pass, IdCliente; BeginString_Huellas must
            ' build its array in the same order.
            Dim results() As Object = Me.Invoke("String_Huellas", New Object() {Idpunto, Pass, IdCliente})
            ' The wrapped response holds one string, returned as element 0 and converted with
            ' CType.
            Return CType(results(0), String)
        End Function

        Public Function BeginString_Huellas(ByVal Idpunto As String, ByVal Pass As String, ByVal IdCliente As Long, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same three values in the same order as the synchronous call, plus the callback and a
            ' state object that the caller gets back through the IAsyncResult.
            Return Me.BeginInvoke("String_Huellas", New Object() {Idpunto, Pass, IdCliente}, callback, asyncState)
        End Function

        Public Function EndString_Huellas(ByVal asyncResult As System.IAsyncResult) As String
            ' Pass the IAsyncResult from BeginString_Huellas; EndInvoke waits for completion and
            ' rethrows any fault from the call.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' arrayIDs is passed as a single string, not an XML array. The fingerprint data returns as
        ''' one base64 block decoded into bytes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_SincronizaHuella/Bajar_Huellas", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_SincronizaHuella", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_SincronizaHuella", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function Bajar_Huellas(ByVal IDPunto As String, ByVal Pass As String, ByVal arrayIDs As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The return attribute marks the result as base64Binary, so the serializer has already
            ' decoded it and results(0) holds a Byte array, not text.
            Dim results() As Object = Me.Invoke("Bajar_Huellas", New Object() {IDPunto, Pass, arrayIDs})
            Return CType(results(0), Byte())
        End Function

        Public Function BeginBajar_Huellas(ByVal IDPunto As String, ByVal Pass As String, ByVal arrayIDs As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Shares the Bajar_Huellas attributes through the name string, so the asynchronous
            ' reply is decoded from base64 in the same way.
            Return Me.BeginInvoke("Bajar_Huellas", New Object() {IDPunto, Pass, arrayIDs}, callback, asyncState)
        End Function

        Public Function EndBajar_Huellas(ByVal asyncResult As System.IAsyncResult) As Byte()
            ' EndInvoke returns the deserialized response values, and element 0 is the decoded
            ' byte block.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), Byte())
        End Function
    End Class

End Namespace
