Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace MxWs_ValidadoresFecha

    ''' <summary>
    ''' Proxy of the server's service of dates, instances and orders of a point.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="MxWs_ValidadoresFechaSoap", [Namespace]:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha"), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class MxWs_ValidadoresFecha
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' The server's clock.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/TraerFecha", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function TraerFecha() As Date
            ' New Object(-1) {} is an empty array because the operation takes no parameters; this
            ' is the only method of the class that sends no idPunto and pass.
            Dim results() As Object = Me.Invoke("TraerFecha", New Object(-1) {})
            ' The method has no failure value, so a caller that must tell an unreachable server
            ' from a real date has to catch the exception that Invoke throws.
            Return CType(results(0), Date)
        End Function

        ''' <summary>
        ''' True when the point's branch is shared with other points.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/PuntoSucursalMultiple", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function PuntoSucursalMultiple(ByVal idPunto As String, ByVal pass As String) As Boolean
            ' idPunto and pass go as strings, in this order. Every other method except TraerFecha
            ' sends the same pair, though not always as its first parameters.
            Dim results() As Object = Me.Invoke("PuntoSucursalMultiple", New Object() {idPunto, pass})
            ' The first value of the reply is unboxed to Boolean and returned as it is.
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' Registers the running client's instance for the point.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/GrabarInstanciaPunto", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function GrabarInstanciaPunto(ByVal idPunto As String, ByVal pass As String, ByVal instancia As Long) As Boolean
            ' instancia is sent as a Long, the same type that TraerInstanciaPunto returns, so a
            ' value stored here can be compared directly with one read back.
            Dim results() As Object = Me.Invoke("GrabarInstanciaPunto", New Object() {idPunto, pass, instancia})
            ' The server's answer as a Boolean; a transport or SOAP failure throws rather than
            ' returning False.
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' The instance registered for the point.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/TraerInstanciaPunto", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function TraerInstanciaPunto(ByVal idPunto As String, ByVal pass As String) As Long
            ' The request is the same two-parameter one as PuntoSucursalMultiple; only the type of
            ' the reply differs.
            Dim results() As Object = Me.Invoke("TraerInstanciaPunto", New Object() {idPunto, pass})
            ' CType unboxes the deserialized reply to Long, the type that GrabarInstanciaPunto
            ' sends.
            Return CType(results(0), Long)
        End Function

        ''' <summary>
        ''' Tells the server that this instance closes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/NotificaCierreInstanciaPunto", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function NotificaCierreInstanciaPunto(ByVal idPunto As String, ByVal pass As String, ByVal instancia As Long) As Boolean
            ' Same parameters, in the same order and with the same types, as GrabarInstanciaPunto.
            Dim results() As Object = Me.Invoke("NotificaCierreInstanciaPunto", New Object() {idPunto, pass, instancia})
            ' The server's Boolean answer is returned unchanged.
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' The point's date (a one-row DataSet XML): tipo 2 at start, 1 periodically.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/ActualizaFechaHorasTablaPunto", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function ActualizaFechaHorasTablaPunto(ByVal tipo As Integer, ByVal fechaXml As String, ByVal idPunto As String, ByVal pass As String) As Boolean
            ' tipo goes first and the date travels as XML text rather than as a Date, so a date
            ' written by the client's Fecha_Str keeps its offset; MxCl_ZonaHoraria reads that
            ' format back.
            Dim results() As Object = Me.Invoke("ActualizaFechaHorasTablaPunto", New Object() {tipo, fechaXml, idPunto, pass})
            ' A failure to reach the server throws instead of returning False.
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' True when the server orders the point to install its update.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/GetFozarActualizar", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function GetFozarActualizar(ByVal versionSW As String, ByVal versionUpgrade As String, ByVal idPunto As String, ByVal pass As String) As Boolean
            ' Both versions are sent as plain strings, versionSW before versionUpgrade, so any
            ' comparison between them is made by the server, not here.
            Dim results() As Object = Me.Invoke("GetFozarActualizar", New Object() {versionSW, versionUpgrade, idPunto, pass})
            ' The Boolean is the server's answer, returned unchanged.
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' True when the server orders the point to repair its database.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/GetForzarRepararBD", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function GetForzarRepararBD(ByVal idPunto As String, ByVal pass As String) As Boolean
            ' The request has the same shape as PuntoSucursalMultiple: idPunto and then pass.
            Dim results() As Object = Me.Invoke("GetForzarRepararBD", New Object() {idPunto, pass})
            ' The server's Boolean is unboxed and returned.
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' The dates of the point's last upload, download, update and verification (DataSet XML, or empty).
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/SetFHSubidaBajada", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function SetFHSubidaBajada(ByVal subida As String, ByVal bajada As String, ByVal actualizacion As String, ByVal verificacion As String, ByVal idPunto As String, ByVal pass As String) As Boolean
            ' Six strings in a fixed order: subida, bajada, actualizacion and verificacion, then
            ' idPunto and pass. Since all of them are strings, two dates passed in the wrong order
            ' still compile.
            Dim results() As Object = Me.Invoke("SetFHSubidaBajada", New Object() {subida, bajada, actualizacion, verificacion, idPunto, pass})
            ' The reply is unboxed to Boolean; a failed call throws.
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' The scheduled restart: "2" when there is none, else the date as a one-row DataSet XML.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/DameFechaHoraReinicio", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function DameFechaHoraReinicio(ByVal idPunto As String, ByVal pass As String) As String
            ' A string reply lets the "2" marker and a date share one return type, so a caller
            ' must test for "2" before reading the text as DataSet XML, for example with
            ' MxCl_ZonaHoraria.AjustarValoresFechaHora.
            Dim results() As Object = Me.Invoke("DameFechaHoraReinicio", New Object() {idPunto, pass})
            ' CType to String leaves a Nothing reply as Nothing.
            Return CType(results(0), String)
        End Function

    End Class

End Namespace
