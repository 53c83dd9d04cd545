' Client proxy for a remote SOAP service that exposes three operations: Existo,
' Lectura_Estado_BorraRegistros and Escritura_Desactivo_BorraRegistros. The last two take a point
' id and its password. Each operation has a blocking method and a Begin/End pair. All of them go
' through the inherited Invoke, BeginInvoke and EndInvoke, which serialize the arguments into a
' document/literal SOAP message, post it to Url and return the reply as an object array whose
' first slot is the return value.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MxWs_BorraRegistros

    ''' <summary>
    ''' DesignerCategory("code") makes Visual Studio open the class as plain code rather than a
    ''' component designer. DebuggerStepThrough makes the debugger step over these thin wrappers
    ''' instead of into them.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="MxWs_BorraRegistrosSoap", [Namespace]:="http://tempuri.org/MxBioSign/MxWs_BorraRegistros"), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class MxWs_BorraRegistros
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public Sub New()
            MyBase.New
            ' This is only the default endpoint. Every Invoke reads Url when it sends, so a caller
            ' can assign another address after construction and before the first call.
            Me.Url = "http://servidor.example/BioSign/WebService/MxWs_BorraRegistr" & _
                "os.asmx"
        End Sub

        ''' <summary>
        ''' Wrapped literal style puts the arguments inside an element named after the operation,
        ''' with one child per parameter named after that parameter. Renaming the method or a
        ''' parameter therefore changes the XML the server receives.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_BorraRegistros/Existo", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_BorraRegistros", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_BorraRegistros", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function Existo() As Boolean
            ' New Object(-1) {} is an empty argument array, because an upper bound of -1 gives
            ' zero elements. A SOAP fault from the server surfaces here as a SoapException instead
            ' of a result.
            Dim results() As Object = Me.Invoke("Existo", New Object(-1) {})
            Return CType(results(0), Boolean)
        End Function

        Public Function BeginExisto(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' BeginInvoke finds the SOAP metadata through the string "Existo" on the synchronous
            ' method above, so the string must stay identical to that method's name.
            Return Me.BeginInvoke("Existo", New Object(-1) {}, callback, asyncState)
        End Function

        Public Function EndExisto(ByVal asyncResult As System.IAsyncResult) As Boolean
            ' EndInvoke blocks until the request finishes and rethrows any transport or SOAP
            ' error. It has to be called once for each Begin call to get the result.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), Boolean)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_BorraRegistros/Lectura_Estado_BorraRegistros", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_BorraRegistros", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_BorraRegistros", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function Lectura_Estado_BorraRegistros(ByVal idPunto As String, ByVal passPunto As String) As String
            ' Invoke pairs the array values with the method's parameters by position, so the order
            ' idPunto, passPunto must match the signature.
            Dim results() As Object = Me.Invoke("Lectura_Estado_BorraRegistros", New Object() {idPunto, passPunto})
            Return CType(results(0), String)
        End Function

        Public Function BeginLectura_Estado_BorraRegistros(ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Lectura_Estado_BorraRegistros", New Object() {idPunto, passPunto}, callback, asyncState)
        End Function

        Public Function EndLectura_Estado_BorraRegistros(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), String)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_BorraRegistros/Escritura_Desactivo_BorraRegistros", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_BorraRegistros", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_BorraRegistros", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function Escritura_Desactivo_BorraRegistros(ByVal idPunto As String, ByVal passPunto As String) As String
            Dim results() As Object = Me.Invoke("Escritura_Desactivo_BorraRegistros", New Object() {idPunto, passPunto})
            Return CType(results(0), String)
        End Function

        Public Function BeginEscritura_Desactivo_BorraRegistros(ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Escritura_Desactivo_BorraRegistros", New Object() {idPunto, passPunto}, callback, asyncState)
        End Function

        Public Function EndEscritura_Desactivo_BorraRegistros(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), String)
        End Function
    End Class

End Namespace
