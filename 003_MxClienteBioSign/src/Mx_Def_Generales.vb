' Holds the client's process-wide state as module fields: paths under the startup folder, the Jet
' connection string, flags set by other code, and the current person, shift and display fields.
' Two background timers act on that state. The one-second timer restarts the application through
' an external launcher when Environment.TickCount wraps. The two-second timer handles clock jumps,
' scheduled restarts, forced updates and forced database repairs; each branch first stops itself
' and the shared oProcesos timer, then resumes both if its action throws. FechaHoraReal derives
' "now" from FechaHoraInicioApp plus ticks elapsed since TiempoMsSysOp, so both must be set before
' it is used. The remaining helpers ensure XML config elements exist, read the last autonumber,
' query attendance events for export, find running processes and their paths, write a size-capped
' log, copy files, download a reader license, and check the configured point.
Imports OleDb
Imports System.IO

''' <summary>
''' Module members exist once per process; the timer handlers run on thread-pool threads and read
''' and write these fields with no locking.
''' </summary>
Module Mx_Def_Generales

    ''' <summary>
    ''' Base folder for the configuration, database, log and launcher paths below; taken once from
    ''' the executable's startup folder.
    ''' </summary>
    Public DirWork As String = System.Windows.Forms.Application.StartupPath
    ''' <summary>
    ''' XML configuration file opened through MxCL_ConfXML by the timer handlers, the license
    ''' download and PuntoEsValido.
    ''' </summary>
    Public FileConf As String = System.Windows.Forms.Application.StartupPath & "\config\ConfXML.xml"
    Public FileConfBck As String = System.Windows.Forms.Application.StartupPath & "\CfgBck.mx"
    Public FileConfBck2 As String = System.Windows.Forms.Application.StartupPath & "\BD\campfix.mx"
    Public FileBD As String = DirWork & "\BD\ZendaLor_Cliente.mdb"
    Public PassBD As String = "<DB_PASSWORD>"
    ''' <summary>
    ''' Field initializers run once when the module is first used, so changing FileBD or PassBD
    ''' later does not change this string.
    ''' </summary>
    Public strCon As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & FileBD & ";Jet OLEDB:Database Password=" & PassBD & ";"
    ''' <summary>
    ''' Folder passed to every EscribirLog call in the timer handlers.
    ''' </summary>
    Public DirLog As String = DirWork & "\Log"
    Public VersionSW As String = "10.0.12"
    Public Tolerancia As Long = 25
    ''' <summary>
    ''' Scheme prefix joined to each host name from HttpColeccion when building the web service URL
    ''' in DescargarLicenciaLector.
    ''' </summary>
    Public VarDireccion As String = "https://"
    Public NumeroInstancia As Long
    Public InstanceName As String = "MXBIOSIGNCLIENTE"
    Public BaseDatosMSDE As String = "ZendaLor_Cliente"

    ' Banderas

    Public bProcMigracion As Boolean = False
    Public bConeccionMSDE As Boolean = False
    Public FlagMotorBD As String = ""
    '**************************************************************************************************************************************
    ' Rutina para detectar tiempo de conexión y evitar perdida de sesión en la Aplicación. Se detecta tiempo transcurrido en min y o horas
    '**************************************************************************************************************************************

    Public FechaHoraInicioApp As DateTime
    ''' <summary>
    ''' Environment.TickCount value taken together with FechaHoraInicioApp; FechaHoraReal measures
    ''' elapsed time from this baseline.
    ''' </summary>
    Public TiempoMsSysOp As Long
    ''' <summary>
    ''' Last tick value seen by TAcumTiempoSysOp_Elapsed, first taken when the module initializes; a
    ''' later reading lower than this one means the counter wrapped.
    ''' </summary>
    Public TiempoSysOpAnt As Long = Environment.TickCount
    Public FechaHoraServer As Boolean
    ''' <summary>
    ''' Target time of a scheduled restart; THoraControl_Elapsed acts on it only while
    ''' ValidaFechaHoraReinicio is True and clears both before restarting.
    ''' </summary>
    Public FechaHoraReinicio As DateTime
    Public ValidaFechaHoraReinicio As Boolean = False
    Public TamañoBD As Double = 0
    Public LeyendoHuellas As Boolean = False

    ''' <summary>
    ''' Both timers are created stopped (System.Timers.Timer default) and fire Elapsed on
    ''' thread-pool threads; the intervals are in milliseconds.
    ''' </summary>
    Public WithEvents THoraControl As New System.Timers.Timer(2000)                   '( 2 segundos )
    Public WithEvents TAcumTiempoSysOp As New System.Timers.Timer(1000)              '( 1 segundos )

    Public IdCliente As Long = 0
    Public IDSensor As String
    Public NumPunto As String
    Public PassCliente As String = "<CLIENT_KEY>"
    Public LicenciaValida As Boolean
    Public VersionValida As Boolean
    Public NombrePersona As String = ""
    Public AvisoPersona As String = ""
    Public NombreDelTurno As String = Nothing
    Public EstadodelDisplay As String = Nothing
    ''' <summary>
    ''' Form instance built when the module initializes and shared by every caller.
    ''' </summary>
    Public conec As New MxFr_MensajeConexion
    Public objSinUnico As MxCl_MiniSincronizador
    Public Bandera_IcoActualizador2 As Boolean = False
    Public Bandera_IcoActualizador As Boolean = False
    Public BandaSangre As Boolean = False
    ''' <summary>
    ''' Only reset to False here, on the first THoraControl tick, when FhMaqAnt has no value yet.
    ''' </summary>
    Public FlagFhMaqAnt As Boolean            ' Flag para detectar cambio de Fh Servidor
    Public FlagSincronizando As Boolean         ' Flag para control de Subidas
    Public FlagMiniSincronizando As Boolean     ' Flag para control de Subidas
    Public FlagCapturando As Boolean            ' Flag para control de captura
    ''' <summary>
    ''' Both forcing flags are read and cleared by THoraControl_Elapsed, so each request runs once.
    ''' </summary>
    Public FlagForzarUp As Boolean = False      ' Flag para forzar actualizacion remotamente
    Public FlagForzarBD As Boolean = False      ' FLAG para forzar reparacion de la BD Remotamente 
    Public FlagMarcaRut As Boolean = False      ' Flag para controlar Generar Marcacion con rut
    Public Flag_FechaInsert As Date = Nothing   ' Flag que controla la siguiente hora válida de marcacion AHORA CONIC
    Public Flag_SucursalCompartida As Boolean = False   ' Flag que define si revisar asignacion en turnos con marcacion x huella.
    Public Huellas As DataTable
    ''' <summary>
    ''' The string is converted to Date, which gives the default Date value, the same value as
    ''' Nothing.
    ''' </summary>
    Public FechaAvisoPersona As Date = "01/01/0001"
    ''' <summary>
    ''' Wall-clock time seen on the previous THoraControl tick; the default value means no tick has
    ''' run yet.
    ''' </summary>
    Public FhMaqAnt As DateTime
    ''' <summary>
    ''' Platform directory separator character ('\' on Windows).
    ''' </summary>
    Public Slash As Char = System.IO.Path.DirectorySeparatorChar
    '
    Public frm_Marcaciones As MxFr_MarcacionesDiarias
    Public frm_Marcaciones2 As MxFr_MarcacionesDiarias2
    Public frmDisplay2 As MxFr_Display2
    Public frmDisplay As MxFr_Display
    Public frmDisplay3 As MxFr_Display3
    Public DiasAsignaturno As Double = 10
    Public DiasRegEvento As Double = 20

    ''' <summary>
    ''' Elapsed time comes from the tick counter, so a change to the machine clock after
    ''' FechaHoraInicioApp is set does not move the result. TickCount is a 32-bit value that runs
    ''' from Integer.MaxValue to Integer.MinValue, so the four branches handle each sign
    ''' combination, computing in Long so no sum overflows. If either reading is exactly 0, no
    ''' branch matches, TiempoTran stays 0 and the start time itself is returned.
    ''' </summary>
    Public Function FechaHoraReal() As Date
        ' Devuelve Fecha y Hora Actual en base 2 timer (tick) del sistema Operativo Windows.
        '----------------------------------------------------------------------------------------
        If FechaHoraInicioApp = Nothing Then Return Nothing
        Dim TiempoMsSysOpAct As Long
        Dim TiempoTran As Long
        TiempoMsSysOpAct = Environment.TickCount
        If TiempoMsSysOp < 0 And TiempoMsSysOpAct > 0 Then
            ' Counter moved from negative through zero with no wrap; the result is the plain
            ' difference less 1 ms. For example, start -1000 and now 500 give 2147483647 + 500 -
            ' (-1000 + 2147483648) = 1499.
            TiempoTran = Integer.MaxValue + TiempoMsSysOpAct - (TiempoMsSysOp - Integer.MinValue)
        ElseIf TiempoMsSysOp < 0 And TiempoMsSysOpAct < 0 Then
            TiempoTran = TiempoMsSysOpAct - TiempoMsSysOp
        ElseIf TiempoMsSysOp > 0 And TiempoMsSysOpAct > 0 Then
            TiempoTran = TiempoMsSysOpAct - TiempoMsSysOp
        ElseIf TiempoMsSysOp > 0 And TiempoMsSysOpAct < 0 Then
            ' Counter passed Integer.MaxValue and wrapped to negative values. For example, start
            ' 2147483000 and now -2147483000 give 2147483647 + (-2147483000 + 2147483648) -
            ' 2147483000 = 1295.
            TiempoTran = Integer.MaxValue + (TiempoMsSysOpAct - Integer.MinValue) - TiempoMsSysOp
        End If

        Return FechaHoraInicioApp.AddMilliseconds(TiempoTran)
    End Function

    ''' <summary>
    ''' Ensures that a direct child of the root with the name kEY exists; the match is
    ''' case-sensitive and only looks one level below the root. When the element is missing, it is
    ''' appended and saved, with "0" as its text for SOLOVERIFICA and empty text for any other key.
    ''' </summary>
    Public Function Valida_Valores_XML(ByVal RutaArchivoXML As String, ByVal kEY As String) As String
        ''--------------------------------------------------------------------------------
        '' Función que extrae el valor de un elemento de un archivo XML 
        ''--------------------------------------------------------------------------------
        Dim N_Valores As Boolean
        Dim xN As Xml.XmlNode
        Dim sResultadoXML As String
        Dim xNEle As System.Xml.XmlElement

        ' Carga en Memoria Archivo XML de Origen Datos
        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.Load(RutaArchivoXML)

        ' Busca el elemento. Filtra por El Elemente kEY.
        For Each xN In xmlDoc.DocumentElement.ChildNodes
            If xN.Name <> kEY Then
                N_Valores = False
            Else
                N_Valores = True
                Exit For
            End If
        Next

        ' Cuando no Existe el Elemento, crea el elemento y lo graba./
        If N_Valores = False Then
            ' The file is kept read-only, so the attribute is cleared first; without this step
            ' Save would fail.
            System.IO.File.SetAttributes(RutaArchivoXML, IO.FileAttributes.Normal)
            xNEle = xmlDoc.CreateElement(kEY)
            If kEY = "SOLOVERIFICA" Then
                xNEle.InnerText = "0"
            Else
                xNEle.InnerText = ""
            End If
            xmlDoc.DocumentElement.AppendChild(xNEle)
            xmlDoc.Save(RutaArchivoXML)
            ' SetAttributes replaces every attribute, so the file ends up with ReadOnly alone.
            System.IO.File.SetAttributes(RutaArchivoXML, IO.FileAttributes.ReadOnly)
        End If

        Return sResultadoXML
    End Function

    ''' <summary>
    ''' Replaces the first root child named kEY with a new element that holds the same text, or "0"
    ''' when that text is empty, then saves the file and marks it read-only. The new element carries
    ''' only text, so any attributes or child elements of the old one are not kept. When kEY is
    ''' absent, nothing is saved and the file keeps the Normal attribute set at the start.
    ''' </summary>
    Public Function graba_Valor(ByVal RutaArchivoXML As String, ByVal kEY As String) As String
        ''--------------------------------------------------------------------------------
        '' Función que graba el valor de un elemento de un archivo XML 
        ''--------------------------------------------------------------------------------
        Dim N_Valores As Boolean
        Dim xmlDoc As New Xml.XmlDocument
        Dim xN As Xml.XmlNode
        Dim sResultadoXML As String
        ' Cleared up front because the file is normally read-only and is saved inside the loop.
        System.IO.File.SetAttributes(RutaArchivoXML, IO.FileAttributes.Normal)

        ' Crea el Objeto Elemento nuevo
        Dim xNEle As System.Xml.XmlElement
        ' The element is created from xmlDoc before Load. Load refills the same document object,
        ' so the element can still take the place of the one found.
        xNEle = xmlDoc.CreateElement(kEY)

        ' Carga en Memoria Archivo XML de Origen Datos
        xmlDoc.Load(RutaArchivoXML)

        ' Recorre el xml por cada elemente 
        For Each xN In xmlDoc.DocumentElement.ChildNodes

            ' Exit For right after ReplaceChild stops the enumeration of ChildNodes before it goes
            ' on over the changed list.
            If xN.Name = kEY Then
                ' Si el valor de la variable esta vacio
                ' Entonces evita que se ingrese un valor null
                ' Puesto que eso provoca error
                xNEle.InnerText = xN.InnerText
                If xNEle.InnerText = "" Then
                    xNEle.InnerText = "0"
                End If
                ' Agrega el nuevo Valor encontrado 
                xmlDoc.DocumentElement.ReplaceChild(xNEle, xN)

                ' Graba los cambios al archivo XML 
                xmlDoc.Save(RutaArchivoXML)
                System.IO.File.SetAttributes(RutaArchivoXML, IO.FileAttributes.ReadOnly)
                Exit For
            End If
        Next

        Return sResultadoXML
    End Function

#Disable Warning BC42105 ' La función solo puede salir de forma explícita con un valor
    Public Function Identity(ByRef Cn As OleDbConnection, Optional ByRef Tr As OleDbTransaction = Nothing) As String
#Enable Warning BC42105 ' La función solo puede salir de forma explícita con un valor
        '--------------------------------------------------------------------------------
        ' Nombre Función: Identity (Semblanza MX)
        ' Versión       : 1.0
        ' Objetivo      : Funcion que abstrae el identity
        ' Observaciones : Evita el enedable
        ' Keywords      : identity()
        '--------------------------------------------------------------------------------*/
        Dim Rd As OleDbDataReader
        Dim sql As String

        ' Se genera el CommandText
        sql = "select @@Identity"

        'Traemos el último autonumérico ingresado por la tabla modificada...
        Dim Cm As OleDbCommand
        ' A command on a connection with a pending local transaction must be given that
        ' transaction, or OleDb refuses to run it.
        If Not IsNothing(Tr) Then
            Cm = New OleDbCommand(sql, Cn, Tr)
        Else
            Cm = New OleDbCommand(sql, Cn)
        End If
        ' Disponemos Consulta Datos en Dataset
        Rd = Cm.ExecuteReader()
        ' Traemos el último autonumérico ingresado por la tabla modificada...
        Rd.Read()
        Identity = Rd.Item(0)
        ' Se cierra la conexión
        Rd.Close()
        ' Se nula la variable
        Rd = Nothing

    End Function

    ''' <summary>
    ''' Every second, checks whether the tick counter dropped below its last reading, which happens
    ''' once in each 49.7-day cycle when it wraps from Integer.MaxValue to Integer.MinValue. On a
    ''' drop it stops the oProcesos timer, logs, clears the scheduled restart, starts the launcher
    ''' with -Run and ends the process; otherwise it just stores the new reading.
    ''' </summary>
    Private Sub TAcumTiempoSysOp_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) _
    Handles TAcumTiempoSysOp.Elapsed
        ' Rutina que detecta el reinicio periodico cada 49 dias y reinicia la aplicacion.
        '--------------------------------------------------------------------------------------------
        If TiempoSysOpAnt > Environment.TickCount Then
            Dim RegEventosCliente As New MxStdBioSign.MxCL_ConfXML(FileConf)
            oProcesos.ApagarTimer()
            RegEventosCliente.EscribirLog(DirLog, "------------------------------------------------------", 1)
            RegEventosCliente.EscribirLog(DirLog, "Se Reinicio la aplicación por exceso de tiempo de encendido.", 1)
            RegEventosCliente.EscribirLog(DirLog, "Hora Aplicación         : " & FechaHoraReal(), 1)
            ' Resetear las variables globales para Reinicio Remoto.
            FechaHoraReinicio = Nothing
            ValidaFechaHoraReinicio = False
            Try
                ' The path is quoted so a folder with spaces stays one argument. End stops the
                ' process at once, so the Catch runs only when Shell itself throws, for example
                ' when the launcher file is missing.
                Shell(Chr(34) & DirWork & "\RunAppBioSign.exe" & Chr(34) & " -Run", AppWinStyle.MinimizedFocus)
                End
            Catch ex As Exception
                RegEventosCliente.EscribirLog(DirLog, "------------------------------------------------------", 1)
                RegEventosCliente.EscribirLog(DirLog, "Error en el reinicio la aplicación por exceso de tiempo de encendido. ", 1)
                RegEventosCliente.EscribirLog(DirLog, "Hora Aplicación         : " & FechaHoraReal(), 1)
                RegEventosCliente.EscribirLog(DirLog, "No se Reinicio Aplicación", 1)
                ' If the launcher cannot be started, the application quits instead of running on
                ' past the wrap.
                Application.Exit()
            End Try
        Else
            TiempoSysOpAnt = Environment.TickCount
        End If
    End Sub

    ''' <summary>
    ''' Every two seconds runs four independent checks in order: a jump in the machine clock, a
    ''' scheduled restart that is due, a forced update and a forced database repair. Each branch
    ''' that acts stops this timer and the oProcesos timer first, so a later tick cannot start the
    ''' same work again while it runs. Its Catch restarts both timers.
    ''' </summary>
    Private Sub THoraControl_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) _
        Handles THoraControl.Elapsed
        '--------------------------------------------------------------------------------------------
        ' Rutina que controla los ajustes de la hora y fecha del servidor conrra la hora del cliente
        ' Parametros     : Sin Parámetros
        ' Retorna        : Sin Retorno
        '--------------------------------------------------------------------------------------------
        'Cargar archivo XML
        Dim ConfigSW As New MxStdBioSign.MxCL_ConfXML(FileConf)
        Dim Segundos As Long

        ' Zona Detección Cambio de Hora Maquina del Cliente 
        If FhMaqAnt = Nothing Then
            FlagFhMaqAnt = False
            FhMaqAnt = Date.Now
        Else
            ' Ticks are about 2 s apart, so a gap above 120 s means the clock was changed or the
            ' machine slept; for example, resuming after a 10-minute sleep gives about 600 s and
            ' triggers the restart.
            Segundos = Math.Abs(DateAndTime.DateDiff(DateInterval.Second, Date.Now, FhMaqAnt))
            If Segundos > 120 Then
                THoraControl.Stop()
                ' ************************************************************************************************************'
                ' Apagar Timer que impide el acceso al tomar huella, detener proceso mientras se sincroniza la información. '
                ' ************************************************************************************************************'
                oProcesos.ApagarTimer()

                ' ************************************************************************************************************'
                ' Actualiza Sistema de Logs y reporta el cambio de hora en el sistema.
                ' ************************************************************************************************************'
                ConfigSW.EscribirLog(DirLog, "------------------------------------------------------", 1)
                ConfigSW.EscribirLog(DirLog, "Se detecto que el computador se Suspendio, Hiberno o", 1)
                ConfigSW.EscribirLog(DirLog, "se intento una manipulación de la hora por lo tanto", 1)
                ConfigSW.EscribirLog(DirLog, "se reinicio la aplicación.", 1)
                Try
                    Shell(Chr(34) & DirWork & "\RunAppBioSign.exe" & Chr(34) & " -Run", AppWinStyle.MinimizedFocus)
                    End
                Catch ex As Exception
                    ConfigSW.EscribirLog(DirLog, "------------------------------------------------------", 1)
                    ConfigSW.EscribirLog(DirLog, "Error en la Deteccion Hibernacion ", 1)
                    ConfigSW.EscribirLog(DirLog, "No se reinicio Aplicacion", 1)
                    ' On a failed launch both timers resume; FhMaqAnt is still updated below, so
                    ' the same jump is not reported again on the next tick.
                    THoraControl.Start()
                    oProcesos.EncenderTimer()
                End Try
            End If
            FhMaqAnt = Date.Now
        End If

        ' Rutina que administra el reinicio programado de la aplicación.
        '----------------------------------------------------------------
        If ValidaFechaHoraReinicio = True Then
            ' Compared with the tick-based time, so moving the machine clock forward does not
            ' bring the restart closer.
            If FechaHoraReinicio <= FechaHoraReal() Then
                THoraControl.Stop()
                ' ************************************************************************************************************'
                ' Apagar Timer que impide el acceso al tomar huella, detener proceso mientras se sincroniza la información. '
                ' ************************************************************************************************************'
                oProcesos.ApagarTimer()

                ' ************************************************************************************************************'
                ' Actualiza Sistema de Logs y reporta el cambio de hora en el sistema.
                ' ************************************************************************************************************'
                ConfigSW.EscribirLog(DirLog, "------------------------------------------------------", 1)
                ConfigSW.EscribirLog(DirLog, "Se Reinicio Remotamente la aplicación.", 1)
                ConfigSW.EscribirLog(DirLog, "Hora Programada Reinicio: " & FechaHoraReinicio, 1)
                ConfigSW.EscribirLog(DirLog, "Hora Aplicación         : " & FechaHoraReal(), 1)
                ' Resetear las variables globales para Reinicio Remoto.
                FechaHoraReinicio = Nothing
                ValidaFechaHoraReinicio = False
                Try
                    Shell(Chr(34) & DirWork & "\RunAppBioSign.exe" & Chr(34) & " -Run", AppWinStyle.MinimizedFocus)
                    End
                Catch ex As Exception
                    ConfigSW.EscribirLog(DirLog, "------------------------------------------------------", 1)
                    ConfigSW.EscribirLog(DirLog, "Error en el reinicio Remoto ", 1)
                    ConfigSW.EscribirLog(DirLog, "Hora Programada Reinicio: " & FechaHoraReinicio, 1)
                    ConfigSW.EscribirLog(DirLog, "Hora Aplicación         : " & FechaHoraReal(), 1)
                    ConfigSW.EscribirLog(DirLog, "No se Reinicio Aplicación", 1)
                    FechaHoraReinicio = Nothing
                    ValidaFechaHoraReinicio = False
                    THoraControl.Start()
                    oProcesos.EncenderTimer()
                End Try
            End If
        End If

        ' Rutina para Forzar actualizacion de la App por Actualizacion en WebSite
        '-------------------------------------------------------------------------
        If FlagForzarUp = True Then
            Dim pathSoftInstall As String
            Dim pathDirSource As String
            Dim strVersionUp As String
            ' pathSoftInstall is built from the version read from the config:
            ' DirWork\Update\<version>\Zip\SetupBioSign.zip.
            strVersionUp = ConfigSW.VersionUpgrade
            pathSoftInstall = DirWork & "\Update\" & strVersionUp & "\Zip\SetupBioSign.zip"
            THoraControl.Stop()
            ' ************************************************************************************************************'
            ' Apagar Timer que impide el acceso al tomar huella, detener proceso mientras se sincroniza la información. '
            ' ************************************************************************************************************'
            oProcesos.ApagarTimer()

            ' ************************************************************************************************************'
            ' Actualiza Sistema de Logs y reporta la Instalacion Automatica de la AppB
            ' ************************************************************************************************************'
            ConfigSW.EscribirLog(DirLog, "------------------------------------------------------", 1)
            ConfigSW.EscribirLog(DirLog, "Se procede a la Instalacion Automatica de la aplicacion.", 1)
            ConfigSW.EscribirLog(DirLog, "Version Instalada  : " & VersionSW, 1)
            ConfigSW.EscribirLog(DirLog, "Version a Instalar : " & ConfigSW.VersionUpgrade, 1)
            ' Cleared before the attempt so one request triggers one update run.
            FlagForzarUp = False
            Try
                ' The shared oProcesos is replaced with a new instance before the update runs; the
                ' Catch resumes the timer on whichever instance oProcesos then holds.
                oProcesos = New MxCl_Procesos
                oProcesos.frmActualizador_Actualizar()
            Catch ex As Exception
                ConfigSW.EscribirLog(DirLog, "------------------------------------------------------", 1)
                ConfigSW.EscribirLog(DirLog, "Error al tratar de Forzar la Actualizacion ", 1)
                ConfigSW.EscribirLog(DirLog, "Version Instalada  : " & VersionSW, 1)
                ConfigSW.EscribirLog(DirLog, "Version a Instalar : " & ConfigSW.VersionUpgrade, 1)
                ConfigSW.EscribirLog(DirLog, "No se Actualizo la Acplicacion", 1)
                FlagForzarUp = False
                THoraControl.Start()
                oProcesos.EncenderTimer()
            End Try
        End If

        '--------------------------------------------------------------------------------------------
        ' Rutina para forzar reparacion de la Base de Datos Access por remoto desde la cuenta
        '--------------------------------------------------------------------------------------------
        If FlagForzarBD = True Then
            THoraControl.Stop()
            ' ************************************************************************************************************'
            ' Apagar Timer que impide el acceso al tomar huella, detener proceso mientras se sincroniza la información. '
            ' ************************************************************************************************************'
            oProcesos.ApagarTimer()

            ' ************************************************************************************************************'
            ' Actualiza Sistema de Logs y reporta la Reparacion Automatica de la BD
            ' ************************************************************************************************************'
            ConfigSW.EscribirLog(DirLog, "------------------------------------------------------", 1)
            ConfigSW.EscribirLog(DirLog, "Se procede a la Reparacion  Automatica  de Base de Datos.", 1)
            ' Cleared before the launch, so the repair is tried once per request; on success both
            ' timers are left stopped.
            FlagForzarBD = False
            Try
                ' MxReparador.exe is started with the argument SILENCIO from the folder of the
                ' running MxClienteBioSign process. The 2 s pause then holds this timer thread
                ' after the launch. A launch that fails goes to the Catch, which resumes the timers.
                If Not Lanzar_AppReparadorBD("MxReparador", "MxClienteBioSign", "SILENCIO") Then Throw New ApplicationException("No se pudo lanzar MxReparador")
                Threading.Thread.Sleep(2000)
            Catch ex As Exception
                ConfigSW.EscribirLog(DirLog, "------------------------------------------------------", 1)
                ConfigSW.EscribirLog(DirLog, "Error al tratar de Forzar Reparar base ", 1)
                ConfigSW.EscribirLog(DirLog, ex.Message.ToString, 1)
                FlagForzarBD = False
                THoraControl.Start()
                oProcesos.EncenderTimer()
            End Try
        End If
        ConfigSW = Nothing
    End Sub

    ''' <summary>
    ''' Starts pathSoftInstall through the shell, so a file that is not an executable opens with the
    ''' program associated with its type. The arguments are the source folder with spaces replaced
    ''' by "*" so it stays one token, then the application name and version, separated by spaces.
    ''' Close only releases the Process handle; it does not wait for the started program or stop it.
    ''' </summary>
    Private Function SetupBioUp_OnFly(ByVal pathSoftInstall As String, ByVal pathDirSource As String, _
                                    ByVal AppBiosign As String, ByVal AppVersion As String)
        '--------------------------------------------------------------------------------------------
        ' Rutina que Lanza la Instalacion de la aplicacion 
        ' Parametros     : 4 Parámetros
        '--------------------------------------------------------------------------------------------
        Dim ObjSoft As New System.Diagnostics.Process
        ObjSoft.StartInfo.FileName = pathSoftInstall
        ObjSoft.StartInfo.UseShellExecute = True
        ObjSoft.StartInfo.Arguments = Replace(pathDirSource.Trim, " ", "*") & " " & AppBiosign.Trim & " " & AppVersion.Trim
        ObjSoft.Start()
        ObjSoft.Close()
        ObjSoft = Nothing
    End Function

    ''' <summary>
    ''' Jet SQL query that returns one row per event not marked deleted, joined with its person. It
    ''' gives the branch and shift names through correlated subqueries and the scheduled and real
    ''' times formatted as HH:MM. Returns Nothing when the connection is not open or when anything
    ''' throws; objTrans is not used.
    ''' </summary>
    Public Function traer_datosExportarAccess(ByVal fecha_consulta As DateTime, _
                ByRef objConeccion As OleDbConnection, Optional ByRef objTrans As OleDbTransaction = Nothing) As DataTable
        '********************************************************************************
        ' funcion que retorna un objeto datatable con el DataSource que contiene la
        ' cantidad de registros que retornará la consulta
        '********************************************************************************
        Dim DataAdapterDatos As OleDbDataAdapter
        Dim dt As DataTable
        Dim strSQLTabla As String
        Try
            If objConeccion.State = ConnectionState.Open Then
                dt = New DataTable
                ' FECHA_MARCACION takes the first non-null of FH1..FH4 and HORA_MARCACION the last
                ' non-null, checked from FH4 back. For example, FH1 null, FH2 on 03/05 at 08:05
                ' and FH4 at 17:30 give the date 03/05 and the time 17:30. The WHERE clause keeps
                ' events whose first non-null FH value is on or after the parameter.
                strSQLTabla = " SELECT (SELECT FORMAT(MX07_SUCURSAL.[MX07_NOMBRE],'@') FROM MX07_SUCURSAL        " & _
                              "                  WHERE MX07_SUCURSAL.MX07_ID=MX13_REG_EVENTO.MX07_IDSUCURSAL)   " & _
                              "                                                        AS SUCURSAL_MARCACION,   " & _
                              " MX01_PERSONAL.Mx01_CodEmpleado AS CODIGO_EMPLEADO,                              " & _
                              " IIF(MX01_PERSONAL.MX01_APEPAT IS NULL,' ',MX01_PERSONAL.MX01_APEPAT)+' ' +      " & _
                              " IIF(MX01_PERSONAL.MX01_APEMAT IS NULL,' ',MX01_PERSONAL.MX01_APEMAT)+',' +      " & _
                              " MX01_PERSONAL.MX01_NOMBRE AS nombre_empleado,                                   " & _
                              " MX01_PERSONAL.MX01_RUT AS RUT_EMPLEADO,                                         " & _
                              " (SELECT MX04_TURNO.MX04_NOMBRE FROM MX04_TURNO                                  " & _
                              "          WHERE MX04_TURNO.MX04_ID=MX13_REG_EVENTO.MX04_IDTURNO AND              " & _
                              "                MX04_TURNO.FECHAELIMINACION IS NULL) AS TURNO_MARCACION,         " & _
                              " FORMAT(IIF(MX13_REG_EVENTO.MX13_FH1 is null,                                    " & _
                              "        IIF(MX13_REG_EVENTO.MX13_FH2 is null,                                    " & _
                              "        IIF(MX13_REG_EVENTO.MX13_FH3 is null,                                    " & _
                              "        IIF(MX13_REG_EVENTO.MX13_FH4 is null,'',MX13_REG_EVENTO.MX13_FH4),       " & _
                              "                                            MX13_REG_EVENTO.MX13_FH3)    ,       " & _
                              "                                            MX13_REG_EVENTO.MX13_FH2)    ,       " & _
                              "          MX13_REG_EVENTO.MX13_FH1),'DD/MM/YYYY') AS FECHA_MARCACION,            " & _
                              " FORMAT(IIF(MX13_REG_EVENTO.MX13_FH4 is null,                                    " & _
                              "        IIF(MX13_REG_EVENTO.MX13_FH3 is null,                                    " & _
                              "        IIF(MX13_REG_EVENTO.MX13_FH2 is null,                                    " & _
                              "        IIF(MX13_REG_EVENTO.MX13_FH1 is null,'',MX13_REG_EVENTO.MX13_FH1),       " & _
                              "                                            MX13_REG_EVENTO.MX13_FH2)    ,       " & _
                              "                                            MX13_REG_EVENTO.MX13_FH3)    ,       " & _
                              "          MX13_REG_EVENTO.MX13_FH4),'HH:MM') AS HORA_MARCACION,                  " & _
                              " FORMAT(MX13_REG_EVENTO.MX13_FH1_TURNO,'HH:MM') AS ENTRADA_TURNO_MARCACION,      " & _
                              " FORMAT(MX13_REG_EVENTO.MX13_FH2_TURNO,'HH:MM') AS SALIDACOL_TURNO_MARCACION,    " & _
                              " FORMAT(MX13_REG_EVENTO.MX13_FH3_TURNO,'HH:MM') AS ENTRADACOL_TURNO_MARCACION,   " & _
                              " FORMAT(MX13_REG_EVENTO.MX13_FH4_TURNO,'HH:MM') AS SALIDA_TURNO_MARCACION,       " & _
                              " FORMAT(MX13_REG_EVENTO.MX13_FH1_REAL,'HH:MM') AS ENTRADA_REAL_MARCACION,        " & _
                              " FORMAT(MX13_REG_EVENTO.MX13_FH2_REAL,'HH:MM') AS SALIDACOL_REAL_MARCACION,      " & _
                              " FORMAT(MX13_REG_EVENTO.MX13_FH3_REAL,'HH:MM') AS ENTRADACOL_REAL_MARCACION,     " & _
                              " FORMAT(MX13_REG_EVENTO.MX13_FH4_REAL,'HH:MM') AS SALIDA_REAL_MARCACION          " & _
                              " FROM MX13_REG_EVENTO, MX01_PERSONAL                                             " & _
                              " WHERE  MX13_REG_EVENTO.MX01_ID=MX01_PERSONAL.MX01_ID AND                        " & _
                              " MX13_REG_EVENTO.FECHAELIMINACION IS NULL AND                                    " & _
                              " IIF(MX13_REG_EVENTO.MX13_FH1 is null,IIF(MX13_REG_EVENTO.MX13_FH2 is null,      " & _
                              " IIF(MX13_REG_EVENTO.MX13_FH3 is null,IIF(MX13_REG_EVENTO.MX13_FH4 is null,      " & _
                              "     '',MX13_REG_EVENTO.MX13_FH4),MX13_REG_EVENTO.MX13_FH3),                     " & _
                              "        MX13_REG_EVENTO.MX13_FH2),MX13_REG_EVENTO.MX13_FH1)>=?                   "
                DataAdapterDatos = New OleDbDataAdapter(strSQLTabla, objConeccion)
                With DataAdapterDatos.SelectCommand.Parameters
                    ' OleDb binds "?" markers by position, so the parameter name is only a label;
                    ' the value is sent typed as a date.
                    .Add("@fechaactualizacion", fecha_consulta).DbType = DbType.Date
                End With
                DataAdapterDatos.Fill(dt)
                DataAdapterDatos.Dispose()
                DataAdapterDatos = Nothing
            End If
        Catch ex As Exception
            dt = Nothing
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' SQL Server version of the export query with the same column names. The NOLOCK hints read
    ''' without taking shared locks, deleted branches and shifts give empty strings instead of NULL,
    ''' and events with all four FH values NULL are filtered on fechaactualizacion instead. Returns
    ''' Nothing when the connection is not open or on any exception.
    ''' </summary>
    Public Function traer_datosExportarSQL(ByVal fecha_consulta As DateTime, _
                ByRef objConeccion As OleDbConnection, Optional ByRef objTrans As OleDbTransaction = Nothing) As DataTable
        '********************************************************************************
        ' funcion que retorna un objeto datatable con el DataSource que contiene la
        ' cantidad de registros que retornará la consulta
        '********************************************************************************
        Dim DataAdapterDatos As OleDbDataAdapter
        Dim dt As DataTable
        Dim strSQLTabla As String
        Try
            If objConeccion.State = ConnectionState.Open Then
                dt = New DataTable
                ' Style 103 formats the date as dd/mm/yyyy. If all four FH values are NULL, '' is
                ' converted to the datetime type of the first argument, 1900-01-01, so the date
                ' reads 01/01/1900.
                strSQLTabla = " Select IsNull((Select mxs.mx07_nombre From mx07_sucursal mxs (nolock)" & _
                              "                             Where mxs.mx07_id=mx13.mx07_idsucursal and                  " & _
                              "mxs.fechaeliminacion is null),'') as SUCURSAL_MARCACION,  " & _
                              "mx01.Mx01_CodEmpleado as CODIGO_EMPLEADO,                               " & _
                              "IsNull(mx01.mx01_apepat,'')+' '+IsNull(mx01.mx01_apemat,'')+ ','+       " & _
                              "IsNull(mx01.mx01_nombre,'') as nombre_empleado,                         " & _
                              "mx01.mx01_rut as RUT_EMPLEADO,                                          " & _
                              "IsNull((Select mxt.mx04_nombre From mx04_turno mxt (nolock)                                  " & _
                              "Where mxt.mx04_id=mx13.mx04_idturno and                         " & _
                              "mxt.fechaeliminacion is null),'') as TURNO_MARCACION" & vbTab & "          ,      " & _
                              "Convert(varchar,IsNull(mx13.mx13_fh1,IsNull(mx13.mx13_fh2,                              " & _
                              "IsNull(mx13.mx13_fh3,IsNull(mx13.mx13_fh4,'')))),103) as FECHA_MARCACION,    " & _
                              "IsNull(substring(convert(varchar,mx13.mx13_fh1_turno,108),0,6),'') as ENTRADA_TURNO_MARCACION,       " & _
                              "IsNull(substring(convert(varchar,mx13.mx13_fh2_turno,108),0,6),'') as SALIDACOL_TURNO_MARCACION,     " & _
                              "IsNull(substring(convert(varchar,mx13.mx13_fh3_turno,108),0,6),'') as ENTRADACOL_TURNO_MARCACION" & vbTab & ",   " & _
                              "IsNull(substring(convert(varchar,mx13.mx13_fh4_turno,108),0,6),'') as SALIDA_TURNO_MARCACION,        " & _
                              "IsNull(substring(convert(varchar,mx13.mx13_fh1_real,108),0,6),'')  as  ENTRADA_REAL_MARCACION,       " & _
                              "IsNull(substring(convert(varchar,mx13.mx13_fh2_real,108),0,6),'')  as  SALIDACOL_REAL_MARCACION,     " & _
                              "IsNull(substring(convert(varchar,mx13.mx13_fh3_real,108),0,6),'')  as  ENTRADACOL_REAL_MARCACION,    " & _
                              "IsNull(substring(convert(varchar,mx13.mx13_fh4_real,108),0,6),'')  as  SALIDA_REAL_MARCACION         " & _
                              "From MX13_Reg_Evento mx13                                                    " & _
                              "inner join mx01_personal mx01                                                " & _
                              "on mx13.mx01_id=mx01.mx01_id                                                 " & _
                              "Where mx13.fechaeliminacion is null and                                     " & _
                              "IsNull(mx13.mx13_fh1,IsNull(mx13.mx13_fh2,IsNull(mx13.mx13_fh3,                     " & _
                              "IsNull(mx13.mx13_fh4,mx13.fechaactualizacion)))) >=  ?               "

                DataAdapterDatos = New OleDbDataAdapter(strSQLTabla, objConeccion)
                With DataAdapterDatos.SelectCommand.Parameters
                    .Add("@fechaactualizacion", fecha_consulta).DbType = DbType.Date
                End With
                DataAdapterDatos.Fill(dt)
                DataAdapterDatos.Dispose()
                DataAdapterDatos = Nothing
            End If
        Catch ex As Exception
            dt = Nothing
        End Try
        Return dt
    End Function

    '*******************************************************************************************************
    ' GENERAR EXCEL: Manipulacion y exportacion de archivos Excel 
    '*******************************************************************************************************
    Public Sub RenderTablaAFormatoExcel(ByVal table As DataTable, ByVal saveAsFile As String)
        Dim TotalReg As Double
        Dim ArchivoHTML As System.IO.StringWriter
        TotalReg = CDbl(table.Rows.Count.ToString) + 1
        If TotalReg < 65536 Then
            ArchivoHTML = New System.IO.StringWriter
        Else
        End If
    End Sub

    ''' <summary>
    ''' Finds the full path of the running process named Nombre_AplicacionEjecutandose and starts
    ''' Nombre_AplicacionEjecutar.exe with that process's folder as working directory. TipoEjec,
    ''' when not empty, is passed as the arguments. Returns True only when Process.Start was reached
    ''' without an exception.
    ''' </summary>
    Public Function Lanzar_AppReparadorBD(ByVal Nombre_AplicacionEjecutar As String, ByVal Nombre_AplicacionEjecutandose As String, Optional ByVal TipoEjec As String = "") As Boolean
        Lanzar_AppReparadorBD = False
        Dim CarpetaSinEjec As String
        Dim Ruta_AplicacionEjecutandose As String
        Dim ObjProceso As System.Diagnostics.Process
        Dim ObjInicioProceso As System.Diagnostics.ProcessStartInfo

        Try
            ObjProceso = New System.Diagnostics.Process
            Ruta_AplicacionEjecutandose = Obtener_RutaApp(Nombre_AplicacionEjecutandose)
            ' An empty path means no matching process was found or its module path could not be
            ' read, so nothing is started and False is returned.
            If Not Ruta_AplicacionEjecutandose.Trim = "" Then
                CarpetaSinEjec = System.IO.Path.GetDirectoryName(Ruta_AplicacionEjecutandose)
                ObjInicioProceso = New System.Diagnostics.ProcessStartInfo
                ObjInicioProceso.WorkingDirectory = CarpetaSinEjec
                ObjInicioProceso.UseShellExecute = False        'modo de Ejecución Code
                ObjInicioProceso.FileName = Nombre_AplicacionEjecutar & ".exe"
                If Not TipoEjec = "" Then
                    ObjInicioProceso.Arguments = TipoEjec
                End If
                System.Diagnostics.Process.Start(ObjInicioProceso)
                ObjInicioProceso = Nothing
                Lanzar_AppReparadorBD = True
            End If
            ObjProceso.Close()
            ObjProceso.Dispose()
            ObjProceso = Nothing
        Catch ex As Exception
            ' Any failure, such as the executable not being found, gives False.
            Lanzar_AppReparadorBD = False
        End Try
    End Function

    ''' <summary>
    ''' Walks every running process and returns the main-module path of the first whose name
    ''' matches, ignoring case; ProcessName has no ".exe", so the argument must not include it
    ''' either. Returns "" when there is no match.
    ''' </summary>
    Public Function Obtener_RutaApp(ByVal Nombre_Aplicacion As String) As String
        Obtener_RutaApp = ""
        Dim Proceso As System.Diagnostics.Process = New System.Diagnostics.Process
        For Each ProcesoTmp As System.Diagnostics.Process In System.Diagnostics.Process.GetProcesses
            Try
                If UCase(ProcesoTmp.ProcessName) = Nombre_Aplicacion.ToUpper Then
                    ' Reading MainModule can throw for processes this one cannot open; the empty
                    ' Catch skips those and the search goes on.
                    Obtener_RutaApp = ProcesoTmp.MainModule.FileName
                    Exit For
                End If
            Catch exc_ProcesoTmp As Exception
            End Try
        Next
        Proceso.Close()
        Proceso.Dispose()
        Proceso = Nothing
    End Function

    ''' <summary>
    ''' Looks only at files directly in the folder and compares full file names ignoring case, so
    ''' the extension must be included. A missing folder or an error while listing gives False.
    ''' </summary>
    Public Function Existe_Ejecutable(ByVal Carpeta_Ejecutable As String, ByVal Nombre_AplicacionConExtension As String) As Boolean
        Existe_Ejecutable = False
        Dim File As String
        Try
            If System.IO.Directory.Exists(Carpeta_Ejecutable) Then
                For Each File In System.IO.Directory.GetFiles(Carpeta_Ejecutable)
                    If System.IO.Path.GetFileName(File).ToUpper = Nombre_AplicacionConExtension.ToUpper Then
                        Existe_Ejecutable = True
                        Exit For
                    End If
                Next
            End If
            Existe_Ejecutable = Existe_Ejecutable
        Catch ex As Exception
            Existe_Ejecutable = Existe_Ejecutable
        End Try
    End Function

    ''' <summary>
    ''' Appends a timestamped line to Ruta\Log.txt. LogNivelagregado is fixed at 1 and And binds
    ''' tighter than Or, so the level test always passes and every Nivel is written.
    ''' </summary>
    Public Sub EscribirLogAux(ByVal Ruta As String, ByVal Evento As String, Optional ByVal Nivel As Integer = 1)
        'LOG SIN CLASE (CLIENTE BIOSIGN)
        Dim LogName As Object
        Dim LogNivelagregado As Long
        LogNivelagregado = 1
        LogName = Ruta & "\Log.txt"
        Try
            If LogNivelagregado = 2 And Nivel = 2 Or LogNivelagregado = 1 Then
                Dim renombrados As Boolean = False
                If System.IO.File.Exists(LogName) Then
                    ' Above 3,042,000 bytes the log is deleted rather than archived, and the new
                    ' file begins with a rotation note.
                    If FileLen(LogName) > 3042000 Then
                        System.IO.File.Delete(LogName)
                        renombrados = True
                    End If
                End If
                ' Makes sure the folder exists before AppendText; CreateDirectory does nothing
                ' when it is already there.
                System.IO.Directory.CreateDirectory(Ruta)
                Dim ObjSW As StreamWriter = System.IO.File.AppendText(LogName)
                If renombrados = True Then
                    ObjSW.WriteLine(Now.ToString & ": Se ha rotado el Archivo de Log Automaticamente")
                End If
                ' Events that begin with "-" are written as a fixed separator line. An empty
                ' Evento makes Substring throw; the empty Catch swallows it and no event line is
                ' written.
                If Evento.Substring(0, 1) <> "-" Then
                    ObjSW.WriteLine(Now.ToString & ": " & Evento)
                Else
                    ObjSW.WriteLine(Now.ToString & ": -----------------------------------------------------------------------")
                End If
                ObjSW.Close()
                ObjSW = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when the source is missing. Otherwise it overwrites the target and marks the
    ''' copy Hidden.
    ''' </summary>
    Public Sub CopiaArchivo(ByVal ArchivoAntiguo As String, ByVal ArchivoNuevo As String)
        If System.IO.File.Exists(ArchivoAntiguo) Then
            If System.IO.File.Exists(ArchivoNuevo) Then
                ' File.Copy refuses to overwrite a read-only target, and each earlier copy left
                ' attributes set, so they are reset to Normal first.
                System.IO.File.SetAttributes(ArchivoNuevo, IO.FileAttributes.Normal)
            End If
            System.IO.File.Copy(ArchivoAntiguo, ArchivoNuevo, True)
            System.IO.File.SetAttributes(ArchivoNuevo, IO.FileAttributes.Hidden)
        End If
    End Sub

    ''' <summary>
    ''' Tries each host from HttpColeccion in order and stops at the first that returns license
    ''' bytes. Those bytes are saved as a zip in the startup folder, the previous license text file
    ''' is deleted, the zip is extracted with DescomprimirArchivo, and the zip is then removed.
    ''' sMensaje is set only on failure: one message for an empty reply and another for any
    ''' exception.
    ''' </summary>
    Public Function DescargarLicenciaLector(ByVal iPunto As Long, Optional ByRef sMensaje As String = "") As Boolean
        Dim isDescargado As Boolean = False
        Dim sDireccion As String = String.Empty
        Dim wsLicenciaLector As New MxClienteBioSign.MxWs_LicenciaLector.MxWs_LicenciaLector
        Dim ObjConf As New MxStdBioSign.MxCL_ConfXML(FileConf)
        Dim sKey As String = "<CLIENT_KEY>"
        Dim FileZip As String
        Dim FileLicense As String
        For Each sDireccion In ObjConf.HttpColeccion
            Try
                wsLicenciaLector.Url = VarDireccion & sDireccion & "/WebService/MxWs_LicenciaLector.asmx"
                ' Timeout is in milliseconds, 30 s per host, so the worst case grows with the
                ' number of configured hosts.
                wsLicenciaLector.Timeout = 30000
                Dim arrDatos() As Byte = wsLicenciaLector.TraerLicencia(sKey, iPunto)
                If Not arrDatos Is Nothing Then
                    FileZip = System.Windows.Forms.Application.StartupPath & "\GrFingerLicenseAgreement.zip"
                    FileLicense = System.Windows.Forms.Application.StartupPath & "\GrFingerLicenseAgreement.txt"
                    Dim fp As FileStream
                    fp = New FileStream(FileZip, FileMode.Create)
                    fp.Write(arrDatos, 0, arrDatos.Length)
                    fp.Close()
                    fp = Nothing
                    ' The old license is deleted first, with its attributes cleared so Delete also
                    ' works on a read-only file.
                    If System.IO.File.Exists(FileLicense) = True Then
                        System.IO.File.SetAttributes(FileLicense, IO.FileAttributes.Normal)
                        System.IO.File.Delete(FileLicense)
                    End If
                    DescomprimirArchivo(FileZip, FileLicense)
                    If System.IO.File.Exists(FileZip) = True Then
                        System.IO.File.SetAttributes(FileZip, IO.FileAttributes.Normal)
                        System.IO.File.Delete(FileZip)
                    End If
                    isDescargado = True
                Else
                    sMensaje = "ERROR - No se encontro un archivo de licencia para este lector."
                End If
                arrDatos = Nothing
            Catch ex As Exception
                sMensaje = "ERROR - No hay conexion con el servidor."
            End Try
            If isDescargado = True Then
                Exit For
            End If
        Next
        Return isDescargado
    End Function

    ''' <summary>
    ''' True only when IDPUNTO and IDCLIENTE from the config both parse as Long and both are
    ''' non-zero. For example, "15" and "0" give False, and an empty or non-numeric value makes
    ''' Parse throw, which also gives False.
    ''' </summary>
    Public Function PuntoEsValido() As Boolean
        Dim PuntoRegistrado As Boolean = False
        Dim MxConfXML As New MxStdBioSign.MxCL_ConfXML(FileConf)
        Dim IDPunto As Long
        Dim IDClienteConf As Long
        Dim strIP As String
        Dim strIDCliente As String

        strIP = MxConfXML.ExtraerValoresXML(FileConf, "IDPUNTO")
        strIDCliente = MxConfXML.ExtraerValoresXML(FileConf, "IDCLIENTE")
        Try
            IDPunto = Long.Parse(strIP)
            IDClienteConf = Long.Parse(strIDCliente)
            If IDPunto <> 0 And IDClienteConf <> 0 Then
                PuntoRegistrado = True
            End If
        Catch ex As Exception
            PuntoRegistrado = False
        End Try
        Return PuntoRegistrado
    End Function

End Module
