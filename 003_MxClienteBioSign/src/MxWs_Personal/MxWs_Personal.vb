' Client proxy for a remote SOAP service with three lookups, each authenticated by a point id and
' its password. Existe_Persona takes a text Rut and a numeric client id and returns a string.
' BuscaDatos_Persona takes a numeric person id and returns a DataSet. Existe_Punto takes only the
' point credentials and returns a Long. Every operation has a blocking method plus a Begin/End
' pair, and all go through the inherited Invoke, BeginInvoke and EndInvoke against the address in
' Url.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MxWs_Personal

    <System.Web.Services.WebServiceBindingAttribute(Name:="MxWs_PersonalSoap", [Namespace]:="http://tempuri.org/MxBioSign/MxWs_Personal"), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class MxWs_Personal
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public Sub New()
            MyBase.New
            ' This is only the initial endpoint. Assigning Url on the instance before a call
            ' redirects every later request.
            Me.Url = "http://servidor.example/BioSign/WebService/MxWs_Personal.asmx"
        End Sub

        ''' <summary>
        ''' idcliente is declared as Double, so it travels as xs:double. A client id larger than
        ''' 2^53 would lose precision before it ever reaches the server.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_Personal/Existe_Persona", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_Personal", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_Personal", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function Existe_Persona(ByVal Rut As String, ByVal idcliente As Double, ByVal idPunto As String, ByVal passPunto As String) As String
            ' Invoke matches the array to the parameters by position, so the order Rut, idcliente,
            ' idPunto, passPunto must stay aligned with the signature.
            Dim results() As Object = Me.Invoke("Existe_Persona", New Object() {Rut, idcliente, idPunto, passPunto})
            Return CType(results(0), String)
        End Function

        Public Function BeginExiste_Persona(ByVal Rut As String, ByVal idcliente As Double, ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Existe_Persona", New Object() {Rut, idcliente, idPunto, passPunto}, callback, asyncState)
        End Function

        Public Function EndExiste_Persona(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' Returning a DataSet makes the reply carry its own schema alongside the rows. The tables
        ''' and columns the caller receives are therefore decided by the server, not by this class.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_Personal/BuscaDatos_Persona", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_Personal", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_Personal", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function BuscaDatos_Persona(ByVal idPersona As Double, ByVal idPunto As String, ByVal passPunto As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("BuscaDatos_Persona", New Object() {idPersona, idPunto, passPunto})
            ' The deserialized DataSet is rebuilt on the client, so changes made to it stay local
            ' unless they are sent back through some other call.
            Return CType(results(0), System.Data.DataSet)
        End Function

        Public Function BeginBuscaDatos_Persona(ByVal idPersona As Double, ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The string must match the synchronous method's name, because BeginInvoke reads the
            ' serialization rules from that method's attributes.
            Return Me.BeginInvoke("BuscaDatos_Persona", New Object() {idPersona, idPunto, passPunto}, callback, asyncState)
        End Function

        Public Function EndBuscaDatos_Persona(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' EndInvoke waits for the response and rethrows any SOAP or transport error before the
            ' cast is attempted.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), System.Data.DataSet)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_Personal/Existe_Punto", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_Personal", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_Personal", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function Existe_Punto(ByVal idPunto As String, ByVal passPunto As String) As Long
            Dim results() As Object = Me.Invoke("Existe_Punto", New Object() {idPunto, passPunto})
            Return CType(results(0), Long)
        End Function

        Public Function BeginExiste_Punto(ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Existe_Punto", New Object() {idPunto, passPunto}, callback, asyncState)
        End Function

        Public Function EndExiste_Punto(ByVal asyncResult As System.IAsyncResult) As Long
            ' EndInvoke must be called once for each BeginExiste_Punto, both to obtain the Long
            ' and to surface any failure.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), Long)
        End Function
    End Class

End Namespace
