' Client proxy for a remote SOAP service with five operations. Existo takes no arguments and
' returns a Boolean. Three operations take a point id and its password and return strings.
' Grabacion_ArchivoLog uploads a byte array and returns nothing. Each operation has a blocking
' method and a Begin/End pair, all routed through the inherited Invoke, BeginInvoke and EndInvoke.
' These serialize the arguments into a wrapped document/literal message, post it to the address in
' Url, and unpack the reply or raise a SoapException on a fault.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MxWs_LogFile

    <System.Web.Services.WebServiceBindingAttribute(Name:="MxWs_LogFileSoap", [Namespace]:="http://tempuri.org/MxBioSign/MxWs_LogFile"), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class MxWs_LogFile
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public Sub New()
            MyBase.New
            ' This is a default only. Every call reads Url at send time, so a different server can
            ' be set on the instance before use.
            Me.Url = "http://servidor.example/BioSign/WebService/MxWs_LogFile.asmx"
        End Sub

        ''' <summary>
        ''' The SOAPAction string in this attribute is what the server uses to dispatch the request.
        ''' Changing it, or the request namespace, means the server no longer recognises the
        ''' operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_LogFile/Existo", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_LogFile", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_LogFile", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function Existo() As Boolean
            ' The argument array is empty because an upper bound of -1 gives zero elements.
            ' results(0) holds the unwrapped return element.
            Dim results() As Object = Me.Invoke("Existo", New Object(-1) {})
            Return CType(results(0), Boolean)
        End Function

        Public Function BeginExisto(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The asynchronous form reuses the synchronous method's metadata through the name
            ' "Existo", so both must stay in step.
            Return Me.BeginInvoke("Existo", New Object(-1) {}, callback, asyncState)
        End Function

        Public Function EndExisto(ByVal asyncResult As System.IAsyncResult) As Boolean
            ' EndInvoke blocks until the reply arrives and rethrows any error, so the Boolean is
            ' only read after a successful exchange.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), Boolean)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_LogFile/Lectura_EstadoLog", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_LogFile", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_LogFile", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function Lectura_EstadoLog(ByVal idPunto As String, ByVal passPunto As String) As String
            Dim results() As Object = Me.Invoke("Lectura_EstadoLog", New Object() {idPunto, passPunto})
            Return CType(results(0), String)
        End Function

        Public Function BeginLectura_EstadoLog(ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Lectura_EstadoLog", New Object() {idPunto, passPunto}, callback, asyncState)
        End Function

        Public Function EndLectura_EstadoLog(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' This operation has the same parameters and return type as Lectura_EstadoLog but a
        ''' different SOAPAction and element name, so the server treats it as a separate operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_LogFile/Lectura_EstadoLog2", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_LogFile", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_LogFile", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function Lectura_EstadoLog2(ByVal idPunto As String, ByVal passPunto As String) As String
            Dim results() As Object = Me.Invoke("Lectura_EstadoLog2", New Object() {idPunto, passPunto})
            Return CType(results(0), String)
        End Function

        Public Function BeginLectura_EstadoLog2(ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Lectura_EstadoLog2", New Object() {idPunto, passPunto}, callback, asyncState)
        End Function

        Public Function EndLectura_EstadoLog2(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), String)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_LogFile/Escritura_DesactivoLog", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_LogFile", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_LogFile", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function Escritura_DesactivoLog(ByVal idPunto As String, ByVal passPunto As String) As String
            ' The values are matched to the parameters by position, so the array must list idPunto
            ' before passPunto, as the signature does.
            Dim results() As Object = Me.Invoke("Escritura_DesactivoLog", New Object() {idPunto, passPunto})
            Return CType(results(0), String)
        End Function

        Public Function BeginEscritura_DesactivoLog(ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Escritura_DesactivoLog", New Object() {idPunto, passPunto}, callback, asyncState)
        End Function

        Public Function EndEscritura_DesactivoLog(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' The base64Binary attribute on arrFile sends the whole array as base64 text in a single
        ''' request, which grows the payload by a third. For example, 3,000 bytes of file become
        ''' 4,000 characters in the XML body, all held in memory during the call.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_LogFile/Grabacion_ArchivoLog", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_LogFile", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_LogFile", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Sub Grabacion_ArchivoLog(ByVal idPunto As String, ByVal passPunto As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal arrFile() As Byte)
            ' This is a Sub, so the returned object array is discarded. A server fault or network
            ' failure still raises an exception here.
            Me.Invoke("Grabacion_ArchivoLog", New Object() {idPunto, passPunto, arrFile})
        End Sub

        Public Function BeginGrabacion_ArchivoLog(ByVal idPunto As String, ByVal passPunto As String, ByVal arrFile() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' arrFile is captured in the argument array when BeginInvoke is called. Changing its
            ' contents before the request is sent can alter what is uploaded.
            Return Me.BeginInvoke("Grabacion_ArchivoLog", New Object() {idPunto, passPunto, arrFile}, callback, asyncState)
        End Function

        Public Sub EndGrabacion_ArchivoLog(ByVal asyncResult As System.IAsyncResult)
            ' There is no return value, but EndInvoke must still be called to complete the
            ' operation and to observe any error it raised.
            Me.EndInvoke(asyncResult)
        End Sub
    End Class

End Namespace
