' Part of the central-server stand-in: one class per web service, one public method per SOAP
' method the client calls, answered from the store and recording what the point sends.
Imports MxStdBioSign

Namespace Servicios

    Public Class MxWs_LicenciaLector
        ''' <summary>
        ''' The reader-licence server always refuses: no licence is sent.
        ''' </summary>
        Public Function TraerLicencia(ByVal PassAsmx As String, ByVal IdPunto As String) As Byte()
            Return Nothing
        End Function

        Public Function TraeClientePunto(ByVal PassAsmx As String, ByVal IdPunto As String) As Long
            Dim Fila As DataRow = Punto(IdPunto)
            Return If(Fila Is Nothing, 0, CLng(Fila("IDCLIENTE")))
        End Function
    End Class

    Public Class MxWs_Personal
        Public Function Existe_Persona(ByVal Rut As String, ByVal idcliente As Double, ByVal idPunto As String, ByVal passPunto As String) As String
            Return CStr(If(Valor("SELECT MX01_ID FROM MX01_PERSONAL WHERE REPLACE(REPLACE(UPPER(MX01_RUT),'.',''),'-','')=? AND MX00_IDCLIENTE=? AND FECHAELIMINACION IS NULL", SinPuntos(Rut), CLng(idcliente)), 0))
        End Function

        Public Function BuscaDatos_Persona(ByVal idPersona As Double, ByVal idPunto As String, ByVal passPunto As String) As DataSet
            Dim Datos As New DataSet
            Datos.Tables.Add(Tabla("MX01_PERSONAL", "SELECT * FROM MX01_PERSONAL WHERE MX01_ID=?", CLng(idPersona)))
            Datos.Tables.Add(Tabla("MX03_HUELLA", "SELECT MX03_ID,MX01_ID,MX03_IDDEDO,MX03_CRC32 FROM MX03_HUELLA WHERE MX01_ID=? AND FECHAELIMINACION IS NULL", CLng(idPersona)))
            Return Datos
        End Function
    End Class

    Public Class MxWs_SincronizaHuella
        ''' <summary>
        ''' A new fingerprint (id 0) is stored and gets its id; a known one with a deletion date is
        ''' marked deleted.
        ''' </summary>
        Public Function Subir_Huella(ByVal idHuella As Double, ByVal idcliente As Double, ByVal idpersonal As Double, ByVal iddedo As Double, ByVal idcrc32 As String, ByVal huella As Byte(), ByVal huellaBMP As Byte(), ByVal Resolucion As String, ByVal Actualiza As String, ByVal elimina As String, ByVal idPunto As String, ByVal passPunto As String) As Long
            If idHuella = 0 Then
                Return Ejecutar("INSERT INTO MX03_HUELLA (MX01_ID,MX00_IDCLIENTE,MX03_IDDEDO,MX03_CRC32,MX03_HUELLA,FECHAACTUALIZACION) VALUES (?,?,?,?,?,?)", CLng(idpersonal), CLng(idcliente), CLng(iddedo), CLng(Val(idcrc32)), huella, Now)
            End If
            If elimina <> "" Then Ejecutar("UPDATE MX03_HUELLA SET FECHAELIMINACION=?, FECHAACTUALIZACION=? WHERE MX03_ID=?", Now, Now, CLng(idHuella))
            Return CLng(idHuella)
        End Function

        Public Function String_Huellas(ByVal Idpunto As String, ByVal Pass As String, ByVal IdCliente As Long) As String
            Return String.Join(",", Tabla("MX03_HUELLA", "SELECT MX03_ID FROM MX03_HUELLA WHERE MX00_IDCLIENTE=? AND FECHAELIMINACION IS NULL ORDER BY MX03_ID", IdCliente).Rows.Cast(Of DataRow)().Select(Function(f) CStr(f(0))))
        End Function

        Public Function Bajar_Huellas(ByVal IDPunto As String, ByVal Pass As String, ByVal arrayIDs As String) As Byte()
            Return New MxWs_SincroHuellas().Sincro_Huellas(arrayIDs, IDPunto, Pass)
        End Function
    End Class

    Public Class MxWs_SincroHuellas
        Public Function Sincro_Huellas(ByVal ids As String, ByVal idPunto As String, ByVal passPunto As String) As Byte()
            Dim Lista As String = String.Join(",", ids.Split(","c).Select(Function(t) CStr(CLng(t))))
            Return Empaquetar(Tabla("MX03_HUELLA", "SELECT MX03_ID,MX03_HUELLA FROM MX03_HUELLA WHERE MX03_ID IN (" & Lista & ")"))
        End Function
    End Class

    Public Class MxWs_LogFile
        ''' <summary>
        ''' "1" when the point's log is wanted, "0" when not, "2" for an unknown point.
        ''' </summary>
        Public Function Lectura_EstadoLog2(ByVal idPunto As String, ByVal passPunto As String) As String
            Dim Fila As DataRow = Punto(idPunto)
            Return If(Fila Is Nothing, "2", CStr(Fila("PEDIRLOG")))
        End Function

        Public Sub Grabacion_ArchivoLog(ByVal idPunto As String, ByVal passPunto As String, ByVal arrFile As Byte())
            Ejecutar("UPDATE PUNTO SET LOG=? WHERE ID=?", arrFile, CLng(idPunto))
        End Sub

        Public Function Escritura_DesactivoLog(ByVal idPunto As String, ByVal passPunto As String) As String
            Ejecutar("UPDATE PUNTO SET PEDIRLOG=0 WHERE ID=?", CLng(idPunto))
            Return "OK"
        End Function
    End Class

    Public Class MxWs_BorraRegistros
        Public Function Lectura_Estado_BorraRegistros(ByVal idPunto As String, ByVal passPunto As String) As String
            Return CStr(Bandera(idPunto, "BORRAREGISTROS"))
        End Function

        Public Function Escritura_Desactivo_BorraRegistros(ByVal idPunto As String, ByVal passPunto As String) As String
            Ejecutar("UPDATE PUNTO SET BORRAREGISTROS=0 WHERE ID=?", CLng(idPunto))
            Return "OK"
        End Function
    End Class

    Public Class MxWs_ValidadoresFecha
        Public Function TraerFecha() As Date
            Return Now
        End Function

        Public Function PuntoSucursalMultiple(ByVal idPunto As String, ByVal pass As String) As Boolean
            Return Bandera(idPunto, "SUCURSALMULTIPLE")
        End Function

        ''' <summary>
        ''' A new instance of the point's client; a restart date already past is done with.
        ''' </summary>
        Public Function GrabarInstanciaPunto(ByVal idPunto As String, ByVal pass As String, ByVal instancia As Long) As Boolean
            Ejecutar("UPDATE PUNTO SET INSTANCIA=? WHERE ID=?", instancia, CLng(idPunto))
            Ejecutar("UPDATE PUNTO SET FECHAREINICIO=NULL WHERE ID=? AND FECHAREINICIO<=?", CLng(idPunto), Now)
            Return True
        End Function

        Public Function TraerInstanciaPunto(ByVal idPunto As String, ByVal pass As String) As Long
            Dim Fila As DataRow = Punto(idPunto)
            Return If(Fila Is Nothing, 0, CLng(Fila("INSTANCIA")))
        End Function

        Public Function NotificaCierreInstanciaPunto(ByVal idPunto As String, ByVal pass As String, ByVal instancia As Long) As Boolean
            Ejecutar("UPDATE PUNTO SET INSTANCIA_CERRADA=? WHERE ID=?", instancia, CLng(idPunto))
            Return True
        End Function

        ''' <summary>
        ''' Type 2 is the point's start, type 1 its periodic report.
        ''' </summary>
        Public Function ActualizaFechaHorasTablaPunto(ByVal tipo As Integer, ByVal fechaXml As String, ByVal idPunto As String, ByVal pass As String) As Boolean
            Ejecutar("UPDATE PUNTO SET " & If(tipo = 2, "FH_INICIO", "FH_PUNTO") & "=? WHERE ID=?", Fecha(fechaXml), CLng(idPunto))
            Return True
        End Function

        ''' <summary>
        ''' The forced update and repair are orders: reported once.
        ''' </summary>
        Public Function GetFozarActualizar(ByVal versionSW As String, ByVal versionUpgrade As String, ByVal idPunto As String, ByVal pass As String) As Boolean
            Return Orden("FORZARACTUALIZAR", idPunto)
        End Function

        Public Function GetForzarRepararBD(ByVal idPunto As String, ByVal pass As String) As Boolean
            Return Orden("REPARARBD", idPunto)
        End Function

        Public Function SetFHSubidaBajada(ByVal subida As String, ByVal bajada As String, ByVal actualizacion As String, ByVal verificacion As String, ByVal idPunto As String, ByVal pass As String) As Boolean
            Ejecutar("UPDATE PUNTO SET FH_SUBIDA=?, FH_BAJADA=?, FH_ACTUALIZACION=?, FH_VERIFICACION=? WHERE ID=?", Fecha(subida), Fecha(bajada), Fecha(actualizacion), Fecha(verificacion), CLng(idPunto))
            Return True
        End Function

        ''' <summary>
        ''' "2" when no restart is scheduled, else the date as a one-row DataSet XML.
        ''' </summary>
        Public Function DameFechaHoraReinicio(ByVal idPunto As String, ByVal pass As String) As String
            Dim Fila As DataRow = Punto(idPunto)
            If Fila Is Nothing OrElse IsDBNull(Fila("FECHAREINICIO")) Then Return "2"
            Dim Fechas As New DataTable("Date")
            Fechas.Columns.Add("Date", GetType(Date))
            Fechas.Rows.Add(Fila("FECHAREINICIO"))
            Dim Datos As New DataSet
            Datos.Tables.Add(Fechas)
            Dim Escritor As New StringWriter
            Datos.WriteXml(Escritor, XmlWriteMode.WriteSchema)
            Return Escritor.ToString()
        End Function

        Private Function Orden(ByVal Columna As String, ByVal idPunto As String) As Boolean
            If Not Bandera(idPunto, Columna) Then Return False
            Ejecutar("UPDATE PUNTO SET " & Columna & "=0 WHERE ID=?", CLng(idPunto))
            Return True
        End Function

        Private Function Fecha(ByVal FechaXml As String) As Object
            If FechaXml = "" Then Return DBNull.Value
            Return MxCl_ZonaHoraria.DataSet_FechaHora(MxCl_ZonaHoraria.AjustarValoresFechaHora(FechaXml))
        End Function
    End Class

    Public Class MxWs_LimpiezaBD
        Public Function Flag_BorradoBD(ByVal idCliente As Long, ByVal idPunto As Long) As Boolean
            Return Bandera(idPunto, "BORRARBD")
        End Function

        Public Function Cambiar_BorradoBD(ByVal idCliente As Long, ByVal idPunto As Long, ByVal flag As Boolean) As Boolean
            Ejecutar("UPDATE PUNTO SET BORRARBD=? WHERE ID=? AND IDCLIENTE=?", If(flag, 1, 0), idPunto, idCliente)
            Return True
        End Function
    End Class

    Public Class wsmxbiox_30
        ''' <summary>
        ''' One row (ID_PERFIL, ID_SUCURSAL) for a user of the client with that RUT and key.
        ''' </summary>
        Public Function Validar_Usuario(ByVal IdCliente As Long, ByVal Rut As String, ByVal Clave As String, ByVal IdPunto As String, ByVal PassPunto As String) As Byte()
            Return Empaquetar(Tabla("USUARIO", "SELECT PERFIL AS ID_PERFIL, IDSUCURSAL AS ID_SUCURSAL FROM USUARIO WHERE REPLACE(REPLACE(UPPER(RUT),'.',''),'-','')=? AND CLAVE=? AND IDCLIENTE=?", SinPuntos(Rut), Clave, IdCliente))
        End Function
    End Class

    Public Class MxWs_Actualizacion
        Public Function TraerFechaServidor() As Date
            Return Now
        End Function

        Public Function TraerUltimaVersion(ByVal IdPunto As String, ByVal PassPunto As String) As String
            Dim Versiones = Tabla("VERSION", "SELECT VERSION FROM VERSION").Rows.Cast(Of DataRow)().Select(Function(f) CStr(f(0)))
            Return If(Versiones.OrderByDescending(Function(v) New Version(v)).FirstOrDefault(), "")
        End Function

        Public Function TraerPaquete(ByVal Version As String, ByVal IdPunto As String, ByVal PassPunto As String) As Byte()
            Return CType(Valor("SELECT PAQUETE FROM VERSION WHERE VERSION=?", Version), Byte())
        End Function
    End Class

End Namespace
