' Starts the client and prepares it to run. It first repairs or backs up the XML configuration. It
' stops if the database repair tool or a second copy of itself is running, and it requires a
' registered point and a reader license before touching the database. It may then empty every
' table when the first server flags it, register a start instance, add missing columns and tables
' to the Access database, and show the status form before handing off to MxCl_Procesos and the
' display form. Module globals such as DirWork, FileConf, FileBD, DirLog, NumPunto and PassCliente
' are filled here in a fixed order that later calls read.
Imports System
Imports System.Diagnostics
Imports MxSincronizacion
Imports System.IO
Imports System.Data
Imports OleDb
Imports MxUpdateBioSign
Imports System.Threading
Imports System.Net.NetworkInformation
Imports System.Xml
Imports MxStdBioSign

Module Main


#Region " Seccion de Función Main de Inicio de programa "

    ''' <summary>
    ''' Created only after the status form closes. THoraControl's synchronizing object comes from
    ''' its form, so it must exist before that assignment. It is set to Nothing again once the
    ''' display form has closed.
    ''' </summary>
    Public oProcesos As MxCl_Procesos
    ''' <summary>
    ''' Relative path appended after VarDireccion and one entry of HttpColeccion to build the
    ''' date-validator service address; both Main and EnvioFechaInicioSistema use it.
    ''' </summary>
    Private URLFechas As String = ("/WebService/MxWs_ValidadoresFecha.asmx")

    ''' <summary>
    ''' Runs on a single-threaded apartment, as Windows Forms requires. The order is binding: paths
    ''' are set before the config is checked, the config is checked before MxCL_ConfXML reads it,
    ''' and TraerPassCliente runs before any service call that passes PassCliente. Each Exit Sub or
    ''' End on the way stops the application without showing the display form.
    ''' </summary>
    <STAThread()> _
    Public Sub Main()
        Dim mxRand As Random
        Dim con As OleDbConnection
        Dim nc As MxCl_Excel
        Dim frm_status As MxFr_ValidaStatusInicial
        Dim cnbase As OleDbConnection
        Dim ws_limpieza As MxWs_BorradoBD.MxWs_LimpiezaBD
        ' Relative path of the cleanup service, joined to dirvirtual and a server entry the same
        ' way as URLFechas.
        Dim URLWebserviceLimpieza As String = ("/webservice/MxWs_LimpiezaBD.asmx")
        Dim Tmp_MxCl_CompactaBase As MxCl_CompactaBase
        Dim Tmp_MxCl_CompactaBase2 As MxCl_CompactaBase
        Dim MxCl_ConfXML_1 As MxCL_ConfXML
        Dim objMxUpdate As MxFc_Update
        ' Holds the ValidaXML result. It later decides whether the schema upgrades and the status
        ' form run, or whether the application stops with a configuration error.
        Dim VariableAsignacionHorasMasDet As Boolean
        Dim URL As String
        Dim dirvirtual As String

        ' Copy of VarDireccion taken at start and used as the prefix of the cleanup service URL.
        dirvirtual = VarDireccion
        URL = ""

        EscribirLogAux(DirLog, "-", 1)
        EscribirLogAux(DirLog, "Definiendo variables de webservices de Borrado.", 1)
        ' Every working path derives from the executable folder. For example, an install in C:\App
        ' gives the database under C:\App\BD, the config at C:\App\Config\ConfXML.xml and logs in
        ' C:\App\Log.
        DirWork = Application.StartupPath
        FileBD = DirWork + "\BD\ZendaLor_Cliente.mdb"
        FileConf = DirWork + "\Config\ConfXML.xml"
        DirLog = DirWork + "\Log"

        Try
            EscribirLogAux(DirLog, "-", 1)
            EscribirLogAux(DirLog, "Definiendo variables de configuracion.", 1)
            ' The config counts as damaged when it is missing, or when any of HTTP1 to HTTP4 or
            ' SHOWDIALOGSYNC has no text. Or evaluates both sides, but VerificarFileConf catches
            ' its own load errors, so a missing file also yields False there rather than an
            ' exception.
            If File.Exists(FileConf) = False Or Not VerificarFileConf() Then
                EscribirLogAux(DirLog, "-", 1)
                EscribirLogAux(DirLog, "Archivo de configuracion dañado.", 1)
                EscribirLogAux(DirLog, "Inicio restauracion de archivo de configuracion.", 1)
                ' RestaurarFileConf returns False only when the backup file does not exist. The
                ' second backup is therefore tried only when the first is absent, not when the
                ' first exists but holds bad content.
                If Not RestaurarFileConf(FileConfBck) Then
                    RestaurarFileConf(FileConfBck2)
                End If
                ' Re-checks after restoring. A failure here is the only path in this block that
                ' stops the application.
                If Not VerificarFileConf() Then
                    EscribirLogAux(DirLog, "-", 1)
                    EscribirLogAux(DirLog, "Archivos de backup dañados.", 1)
                    EscribirLogAux(DirLog, "Aplicacion Finalizada.", 1)
                    MessageBox.Show("Error 1722: No se puede abrir la aplicacion, comuniquese con el administrador.")
                    Exit Sub
                End If
            Else
                ' A healthy config is left as it is; only missing backup copies are created.
                VerificaCopiasConf()
            End If
        Catch ex As Exception
            EscribirLogAux(DirLog, "error de configs", 1)
        End Try

        ValidaVerificacion()
        EscribirLogAux(DirLog, "-", 1)
        EscribirLogAux(DirLog, "Pasando funcion de ValidaVerificacion.", 1)

        ' Reads the configuration only now that it has either passed the check or been restored.
        MxCl_ConfXML_1 = New MxCL_ConfXML(FileConf)

        ' An empty or zero upgrade version is replaced by the running VersionSW, so a fresh or
        ' reset file records the build that first opened it.
        If MxCl_ConfXML_1.VersionUpgrade = "" Or MxCl_ConfXML_1.VersionUpgrade = "0" Then
            MxCl_ConfXML_1.GrabaValoresXML(FileConf, "NEWVERSION", VersionSW)
            EscribirLogAux(DirLog, "-", 1)
            EscribirLogAux(DirLog, "Grabando XML NEWVERSION.", 1)
        End If

        MxCl_ConfXML_1.EscribirLog(DirLog, "-", 1)
        MxCl_ConfXML_1.EscribirLog(DirLog, "Se inicio la Aplicación", 1)
        MxCl_ConfXML_1.EscribirLog(DirLog, "Version Actual :" & VersionSW, 1)

        Try
            ' While any process named MxReparador is running, the client exits before opening the
            ' database. Errors raised during the process scan are logged, and startup goes on.
            If Localizar_Proceso("MxReparador") Then
                MxCl_ConfXML_1.EscribirLog(DirLog, "Aplicacion de reparacion de base de datos del cliente activa.", 1)
                Exit Sub
            End If
        Catch ex As Exception
            MxCl_ConfXML_1.EscribirLog(DirLog, "-error 18455-", 1)
        End Try

        EscribirLogAux(DirLog, "-", 1)
        EscribirLogAux(DirLog, "Funcion de validacion de Proceso ValidarProcesoUnico2.", 1)
        Try
            ' GetProcessesByName includes this process, so a count above one means another copy is
            ' already running. In that case this copy exits and leaves the other one untouched.
            If Not ValidarProcesoUnico2(FileConf) Then
                MxCl_ConfXML_1.EscribirLog(DirLog, "No se pudo validar proceso unico, se cerrara la aplicacion", 1)
                Exit Sub
            End If

        Catch ex As Exception
            MxCl_ConfXML_1.EscribirLog(DirLog, "-Error en counters", 1)
        End Try

        ' Runs the MxCl_Excel cleanup before any form starts; the instance is dropped right after.
        nc = New MxCl_Excel
        nc.limpiar_excels()
        nc = Nothing
        ' True only if the config parses as XML and SQW reads it without throwing. The result is
        ' kept for the schema step further down.
        VariableAsignacionHorasMasDet = ValidaXML()

        ' Without a valid point, the registration form runs instead, and End terminates the
        ' process when that form closes, so nothing below runs in that session.
        If Not PuntoEsValido() Then
            Dim frmPunto As New MxFr_IngresoPunto
            Application.Run(frmPunto)
            End
        End If

        '--------------->>>> Al llegar hasta esta parte la Licencia ya Existe ó a sido descargada <<<---------------

        THoraControl.Start()

        ' IdCliente and then TraerPassCliente fill the globals that the license download, the
        ' update client and the service calls below pass along.
        IdCliente = MxCl_ConfXML_1.IDCliente
        TraerPassCliente()

        Dim logMsg As String = String.Empty
        ' DescargarLicenciaLector reports problems through logMsg. An empty message is the only
        ' case in which the normal start continues.
        DescargarLicenciaLector(MxCl_ConfXML_1.IDPunto, logMsg)

        ' A non-empty message is shown and ends startup, because everything that follows sits in
        ' the Else branch.
        If logMsg <> String.Empty Then
            Dim Dr As DialogResult
            Dr = MsgBox(logMsg, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Descarga de licencia lector")
        Else
            '******************* Trae la hora inicial del cliente ***********************
            THoraControl.Start()
            'Existe la base de datos ?
            If File.Exists(FileBD) = False Then

                ' The repair tool is started with the client name and a silent flag. Main then
                ' waits 7000 ms so the tool can recreate the database before the file size is read
                ' and connections open.
                If Existe_Ejecutable(DirWork, "MxReparador.exe") Then
                    MxCl_ConfXML_1.EscribirLog(DirLog, "Error, no se encuentra la base de datos, procedera a repararse.", 1)
                    ' The BD folder is created first so the repair tool has a place to write the
                    ' database.
                    If Not Directory.Exists(DirWork & "/BD") Then
                        Directory.CreateDirectory(DirWork & "/BD")
                    End If
                    Lanzar_AppReparadorBD("MxReparador", "MxClienteBioSign", "SILENCIO")

                    System.Threading.Thread.Sleep(7000)
                Else
                    MxCl_ConfXML_1.EscribirLog(DirLog, "Error, no se encuentra el ejecutable de reparacion de base de datos.", 1)
                End If
            End If

            ' The size is read only after the repair wait, so a database the tool rebuilt in time
            ' is measured rather than left at zero.
            Dim varFileBD_BakPost As New FileInfo(Mx_Def_Generales.FileBD)
            ' Size in megabytes as a Double; for example, 52,428,800 bytes gives 50. A database
            ' still missing (the repair absent or not done yet) leaves it at 0.
            If varFileBD_BakPost.Exists Then TamañoBD = (varFileBD_BakPost.Length / 1024) / 1024

            ' This instance is used only to compact the file after a server-requested wipe.
            Tmp_MxCl_CompactaBase2 = New MxCl_CompactaBase
            EscribirLogAux(DirLog, "-", 1)
            EscribirLogAux(DirLog, "Escribiendo en el log el IdPunto y el IDCliente.", 1)

            Try

                ' If Open throws, the Catch below logs it, and the wipe is skipped for this start.
                cnbase = New OleDbConnection
                cnbase.ConnectionString = strCon
                cnbase.Open()

                ws_limpieza = New MxWs_BorradoBD.MxWs_LimpiezaBD

                ' The Exit For at the end of the body means only the first address in
                ' HttpColeccion is asked. A failure there is not retried on the other entries,
                ' unlike EnvioFechaInicioSistema.
                For Each Cadena As String In MxCl_ConfXML_1.HttpColeccion

                    ' Address built as dirvirtual, then the server entry, then
                    ' /webservice/MxWs_LimpiezaBD.asmx.
                    ws_limpieza.Url = dirvirtual & Cadena & URLWebserviceLimpieza

                    'Por si se necesita Borrar la base...
                    If ws_limpieza.Flag_BorradoBD(MxCl_ConfXML_1.IDCliente, MxCl_ConfXML_1.IDPunto) Then
                        EscribirLogAux(DirLog, "-", 1)
                        ' Borrar_BaseDatos on the next line empties every user table through this
                        ' open connection but keeps the tables themselves.
                        EscribirLogAux(DirLog, "Empezando borrado.", 1)

                        'Busca las tablas de las cuales borraremos los Registros
                        Borrar_BaseDatos(cnbase)

                        EscribirLogAux(DirLog, "Termino borrado borrado.", 1)
                        'Lo pone como completo
                        If ws_limpieza.Cambiar_BorradoBD(MxCl_ConfXML_1.IDCliente, MxCl_ConfXML_1.IDPunto, False) Then
                            ' Compaction runs only when the server accepts the request to reset
                            ' the wipe flag to False. If that call returns False, the rows are
                            ' already deleted but the file is left uncompacted.
                            Tmp_MxCl_CompactaBase2.CompactarBase()
                        End If

                    End If
                    Exit For ' para que solo pase el ciclo una vez
                Next

                cnbase.Close()
                ws_limpieza.Dispose()

            Catch ex As Exception
                MxCl_ConfXML_1.EscribirLog(DirLog, "-", 1)
                MxCl_ConfXML_1.EscribirLog(DirLog, "Error en el borrado de tablas", 1)
                MxCl_ConfXML_1.EscribirLog(DirLog, "Error :" & ex.Message, 1)
                cnbase.Close()
            End Try

            Tmp_MxCl_CompactaBase2 = Nothing
            ws_limpieza = Nothing
            cnbase = Nothing

            ' Prepared before the instance is registered, but run only if ValidaXML succeeded.
            frm_status = New MxFr_ValidaStatusInicial
            frm_status.confXML = FileConf

            ' Uses the point ID and the key from TraerPassCliente to ask the server for its date.
            objMxUpdate = New MxUpdateBioSign.MxFc_Update(MxCl_ConfXML_1.IDPunto, PassCliente)
            Dim FechaServidor As Date

            FechaServidor = objMxUpdate.TraerFechaServidor(FileConf)
            Dim strRND As String
            Dim strInstancia As String
            mxRand = New Random()
            ' Random.Next excludes its upper bound, so the suffix ranges from 100 to 998 and
            ' always has three digits.
            strRND = mxRand.Next(100, 999)
            ' The format yyyyMMddHHmmssf yields 15 digits, from the year down to tenths of a
            ' second. With the three-digit suffix, the instance number has 18 digits, which fits
            ' in a Long whose maximum has 19 digits.
            strInstancia = FechaServidor.ToString("yyyyMMddHHmmssf") & strRND
            Try
                ' Parse failures and service errors share one empty Catch. An unreachable server
                ' therefore still lets startup go on with whatever NumeroInstancia then holds.
                NumeroInstancia = Long.Parse(strInstancia)
                MxCl_ConfXML_1.EscribirLogs("Se inicia la aplicacion con la instancia : " & NumeroInstancia, 1)
                Dim WS_ValidadoresFecha As New MxClienteBioSign.MxWs_ValidadoresFecha.MxWs_ValidadoresFecha
                ' The timeout is in milliseconds, so this call can hold up startup for at most
                ' five seconds.
                WS_ValidadoresFecha.Timeout = 5000

                ' Only the first server entry is used, as in the cleanup loop above.
                For Each Cadena As String In MxCl_ConfXML_1.HttpColeccion
                    WS_ValidadoresFecha.Url = VarDireccion & Cadena & URLFechas
                    WS_ValidadoresFecha.GrabarInstanciaPunto(MxCl_ConfXML_1.IDPunto, PassCliente, NumeroInstancia)
                    Exit For
                Next
            Catch ex As Exception

            End Try

            ' The schema steps run in this order, and each opens and closes its own connection.
            ' Each one checks before it changes anything, so running them on an already upgraded
            ' database changes nothing. Application.Run then blocks until the status form closes.
            If VariableAsignacionHorasMasDet = True Then
                ValidaImpresora()
                Crea_CamposenTurno()
                Crea_Campos_HRDISC_Asigturno()
                Crea_Campo_HRDISC_RegEvento()
                Crea_MarcacionPresencia()
                Alter_Columna_CodEmpleado()
                Corregir_NombreTurnos()
                CreaTabla_MX22_JUSTIFICACION()
                Corregir_MarcacionClave()
                Corregir_TablaPersonaCampoUsoHuella()
                Corregir_TablaHuellasCampoUsoHuella()
                Crea_FlagSincronizacionHuella()
                Application.Run(frm_status)
                URL = ""
            Else
                ' MsgBox with OkOnly returns MsgBoxResult.Ok, whose value is 1, so this test is
                ' met every time and Main returns here.
                If MsgBox("Error de Conexion Existe un problema en el archivo de configuracion", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Error de Configuración") <> 0 Then
                    Exit Sub
                End If
            End If

            frm_status = Nothing
            MxCl_ConfXML_1.EscribirLog(DirLog, "Aplicación Sincronizanda, Fecha y Hora Obtenida: " & FechaHoraReal().ToString, 1)

            ' AutoReset True makes the accumulator timer fire at every interval instead of only
            ' once.
            TAcumTiempoSysOp.AutoReset = True
            TAcumTiempoSysOp.Start()

            Try
                ' Clears ReadOnly and any other attributes on the database file so the updates
                ' that follow can write to it. A failure is only logged.
                File.SetAttributes(FileBD, FileAttributes.Normal)
            Catch ex As Exception
                MxCl_ConfXML_1.EscribirLog(DirLog, "Error al tratar de cambiar los permisos de la base de datos a Normal.", 1)
            End Try

            ' oProcesos must exist before THoraControl is bound to its frmActualizador. With
            ' SynchronizingObject set, the timer's handlers are run through that form's thread.
            oProcesos = New MxCl_Procesos
            THoraControl.SynchronizingObject = oProcesos.frmActualizador

            oProcesos.FechasdeProceso()

            ' Sends the start time to the first server that accepts it.
            EnvioFechaInicioSistema()


            'Aplica un delete a los registros del cliente que son viejos y que se encuentrasn repetidos
            Tmp_MxCl_CompactaBase = New MxCl_CompactaBase
            Try
                ' An error in the purge of old duplicate records is logged and does not stop
                ' startup.
                Tmp_MxCl_CompactaBase.BorradoRegistros()
                EscribirLogAux(DirLog, "-", 1)
                MxCl_ConfXML_1.EscribirLog(DirLog, "Borrado de Registros Antiguos Correcto.", 1)
            Catch ex As Exception
                EscribirLogAux(DirLog, "-", 1)
                EscribirLogAux(DirLog, "Error en Borrado de Registros Antiguos en la Base de Datos.", 1)
                EscribirLogAux(DirLog, "Error :" & ex.Message, 1)
            End Try


            oProcesos.ForzarRepararBase()
            oProcesos.LeerFechaHoraReinicio()
            oProcesos.ForzarActualizacion()
            oProcesos.LeerHuellasBD()

            ' Turned on only after the repair, restart-time, update and fingerprint loading calls
            ' above have run in that order.
            oProcesos.EncenderTimer()


            ' The config reader is released here; the code below uses only globals.
            MxCl_ConfXML_1 = Nothing

            Con = New OleDbConnection
            Con.ConnectionString = strCon
            Con.Open()

            ' The update stamp is set ahead of server time by the sync interval plus 180 seconds.
            ' For example, a SegundosparaSincronizar of 60 gives 240 seconds after FechaHoraReal.
            Corrector_TurnosNulos(Con, FechaHoraReal, oProcesos.SegundosparaSincronizar + 180)

            Con.Close()
            Con.Dispose()

            Try
                ' Any error leaves the flag False, so the point is then treated as not sharing its
                ' branch.
                Flag_SucursalCompartida = EsSucursalMultiple()
                If Flag_SucursalCompartida Then
                    EscribirLogAux(DirLog, " La Sucursal del Punto " & NumPunto & " esta Compartida con otro", 1)
                Else
                    EscribirLogAux(DirLog, " La Sucursal del Punto " & NumPunto & " NO esta Compartida", 1)
                End If
            Catch ex As Exception
                Flag_SucursalCompartida = False
                EscribirLogAux(DirLog, " Error al tratar de saber si el punto tiene una sucursal compartida. " & ex.Message.ToString, 1)
            End Try

            Con = Nothing


            ' Both objects are globals. The display form runs as the main message loop, and when
            ' it closes, oProcesos is released and the application exits.
            objSinUnico = New MxCl_MiniSincronizador()
            frmDisplay3 = New MxFr_Display3

            Application.Run(frmDisplay3)


            oProcesos = Nothing
            Application.Exit()

        End If
    End Sub

    ' Envía la fecha de inicio del sistema para almacenarla en PUNTO.
    Private Sub EnvioFechaInicioSistema()
        Dim strurl As String = ""
        Dim hecho As Boolean = False
        Dim fechasys As Date = Nothing
        Dim strFechaSistema As String = ""

        Dim ws_Fechas As New MxClienteBioSign.MxWs_ValidadoresFecha.MxWs_ValidadoresFecha
        Dim xmlc As New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)

        ' Tries each configured server in order. A call that returns without an exception counts
        ' as done and ends the loop; one that throws moves on to the next entry. If every entry
        ' fails, nothing is reported and no error reaches the caller.
        For Each Cadena As String In xmlc.HttpColeccion
            strurl = Cadena
            Try
                ws_Fechas.Url = Mx_Def_Generales.VarDireccion & strurl & URLFechas
                strFechaSistema = MxMd_Funciones.Fecha_Str(FechaHoraReal)
                ' The first argument, 2, is passed unchanged to the service, together with
                ' FechaHoraReal as text from Fecha_Str, the point number and the key.
                ws_Fechas.ActualizaFechaHorasTablaPunto(2, strFechaSistema, Mx_Def_Generales.NumPunto, Mx_Def_Generales.PassCliente)
                hecho = True
                'Si se genera una excepcion es porque no actualizó y debe ir al siguiente que está en la colección
            Catch ex As Exception
                hecho = False
            End Try
            If hecho Then 'Ya hizola actualizacion exitosa 
                Exit For 'Si se hizo la actualizacion sale del ciclo
                ' si no se genera una excepcion porque ya actualizó, entonces vuelve a ciclar pero el webservice no hace nada
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the server date through MxFc_Update. NumPunto and PassCliente must already have been
    ''' set by TraerPassCliente, or the request carries empty values.
    ''' </summary>
    Public Function TraerFHServer( _
           ) As Date
        Dim ObjFteUpdate As New MxUpdateBioSign.MxFc_Update(NumPunto, PassCliente)
        Dim OFechaHora As New Date

        OFechaHora = ObjFteUpdate.TraerFechaServidor(FileConf)

        TraerFHServer = OFechaHora

    End Function
    ''' <summary>
    ''' Unlike ValidarProcesoUnico2, this check ends every other process with this process's name
    ''' after telling the user, and waits for each to exit. If listing processes fails, it does
    ''' nothing. If a kill fails, it shows an error and End stops this process as well.
    ''' </summary>
    Private Sub ValidarProcesoUnico()
        Dim MxCl_ConfXML_2 As MxCL_ConfXML
        Dim Id_Proceso As Long
        Dim Procesos_Cliente() As Diagnostics.Process
        Dim func_err As Boolean

        MxCl_ConfXML_2 = New MxCL_ConfXML(FileConf)

        'obtiene el id del proceso del programa
        Try
            Id_Proceso = Diagnostics.Process.GetCurrentProcess.Id
            'obtiene los procesos corriendo que tengan este assemblyname, en el .Net devuelve el AssemblyName como ProcessName
            Procesos_Cliente = Diagnostics.Process.GetProcessesByName(Diagnostics.Process.GetCurrentProcess.ProcessName)
        Catch
            func_err = True
        End Try
        If Not func_err Then
            'hay mas de una aplicacion corriendo, matar procesos del cliente y abortar
            Try
                If Procesos_Cliente.Length > 1 Then
                    '1.- Matar
                    MsgBox("Se ha detectado que la aplicación BioSign ya se encuentra en funcionamiento" & Chr(13) & "en su computadora, se procedera a Reiniciarla.", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Aviso de Reinicio de Biosign")
                    MxCl_ConfXML_2.EscribirLog(DirLog, "Se ha detectado que BioSign ya se encuentra en funcionamiento", 1)
                    MxCl_ConfXML_2.EscribirLog(DirLog, "por lo que se terminaran los otros procesos.", 1)
                    Dim Proceso_Terminar As Diagnostics.Process
                    For Each Proceso_Terminar In Procesos_Cliente
                        ' The current process also matches the name, so its own ID is skipped.
                        If Proceso_Terminar.Id <> Id_Proceso Then
                            Proceso_Terminar.Kill()
                            Proceso_Terminar.WaitForExit()
                        End If
                    Next
                End If
            Catch
                MsgBox("No fue posible terminar el funcionamiento de las otras instalancias abiertas de BioSign" & Chr(13) & _
                       "Por favor termine la aplicación BioSign a través del administrador de tareas." & Chr(13) & _
                       "El programa no puede iniciase hasta que esten cerradas todas las otras instanacias abiertas.", _
                       MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Error al cerrar otras instalancias de BioSign")
                MxCl_ConfXML_2.EscribirLog(DirLog, "No fue posible terminar el funcionamiento de las otras instalancias abiertas de BioSign", 1)
                'la aplicacion se termina aqui
                End
            End Try
        End If
        MxCl_ConfXML_2 = Nothing
    End Sub

    ''' <summary>
    ''' Returns True when this is the only process with its name. Otherwise it logs the duplicate
    ''' start and returns False, without stopping or ending anything. The FileConf parameter shadows
    ''' the module field and is used only by the log writer.
    ''' </summary>
    Private Function ValidarProcesoUnico2(ByVal FileConf As String) As Boolean
        Dim Id_Proceso As Long
        Dim Procesos_Cliente() As Diagnostics.Process
        Dim func_err As Boolean = False
        Dim notExit As Boolean = True

        'obtiene el id del proceso del programa
        Id_Proceso = Diagnostics.Process.GetCurrentProcess.Id
        'obtiene los procesos corriendo que tengan este assemblyname, en el .Net devuelve el AssemblyName como ProcessName
        Procesos_Cliente = Diagnostics.Process.GetProcessesByName(Diagnostics.Process.GetCurrentProcess.ProcessName)
        If Procesos_Cliente.Length > 1 Then
            Dim objMx_Log As New MxCl_ConfXML(FileConf)
            objMx_Log.EscribirLog(DirLog, "------------------------------------------------------", 1)
            objMx_Log.EscribirLog(DirLog, "Se detecto que la aplicacion se ha intentado iniciar por mas de una vez", 1)
            objMx_Log.EscribirLog(DirLog, "Se procedera a iniciar el Runapp " & System.DateTime.Now, 1)
            objMx_Log.EscribirLog(DirLog, "------------------------------------------------------", 1)
            objMx_Log = Nothing
            notExit = False
        End If
        Return notExit
    End Function
    
    ''' <summary>
    ''' Kills the first process whose name matches, ignoring case, and waits for it to end; any
    ''' later matches keep running. A process whose name cannot be read throws inside the loop, and
    ''' the empty Catch skips it.
    ''' </summary>
    Private Sub Apagar_Proceso(ByVal Nombre_Aplicacion As String)
        '------------------------------------------------------------------
        ' 16 Enero 2007
        ' Abre la responsabilidad de apagar proceso , buscando el nombre de la aplicacion
        ' y posteriormente lo termina
        '------------------------------------------------------------------
        Dim Proceso_Principal As Process = Nothing
        Dim Proceso As New Process
        Dim Proceso_Actual As Process
        Dim MxEx As Exception
        'localiza el proceso principal del sistema de transferencias
        For Each Proceso_Actual In Process.GetProcesses
            Try
                ' UCase on one side and ToUpper on the other make the comparison ignore case.
                If UCase(Proceso_Actual.ProcessName) = Nombre_Aplicacion.ToUpper Then
                    Proceso_Principal = Proceso_Actual
                    Exit For
                End If
            Catch MxEx
            End Try
        Next
        Proceso.Dispose()
        Proceso = Nothing

        'si existe el Proceso principal entonces se manda la señal
        If Not IsNothing(Proceso_Principal) Then
            Proceso_Principal.Kill()
            Proceso_Principal.WaitForExit()
            Proceso_Principal.Close()
            Proceso_Principal.Dispose()
        End If

        Proceso_Principal = Nothing
    End Sub
    ''' <summary>
    ''' Uses the same case-insensitive scan as Apagar_Proceso and returns True on the first match.
    ''' For example, a process listed as mxreparador matches the name MxReparador. Processes whose
    ''' name cannot be read are skipped.
    ''' </summary>
    Private Function Localizar_Proceso(ByVal Nombre_Proceso As String) As Boolean
        Dim Proceso As New Process
        Dim Proceso_Actual As Process
        Dim MxEx As Exception
        Localizar_Proceso = False
        'localiza el proceso principal del sistema de transferencias
        For Each Proceso_Actual In Process.GetProcesses
            Try
                If UCase(Proceso_Actual.ProcessName) = Nombre_Proceso.ToUpper Then
                    Localizar_Proceso = True
                    Exit For
                End If
            Catch MxEx
            End Try
        Next
        Proceso.Dispose()
        Proceso = Nothing
    End Function
    '-----------------------------------------------------------------------------------------------------
    ' 20-03-2007
    '-----------------------------------------------------------------------------------------------------
    Private Function TraerPassCliente()
        ' Derives the client key from the point ID and IDSensor through VerificadorPunto.GenKey.
        ' It stores the point number and the key in the globals NumPunto and PassCliente and
        ' returns nothing.
        Dim Verificador As New PrilaVia.VerificadorPunto
        Dim MxCl_ConfXML_3 As New MxCL_ConfXML(FileConf)

        NumPunto = CStr(MxCl_ConfXML_3.IDPunto)
        PassCliente = Verificador.GenKey(NumPunto, IDSensor)

    End Function
    ''' <summary>
    ''' Works in two stages. The file must first parse as XML, and then MxCL_ConfXML must open it
    ''' and SQW must return without throwing. A failure in either stage yields False.
    ''' </summary>
    Private Function ValidaXML() As Boolean
        Dim doc As New XmlDocument
        Dim respuesta As Boolean
        Try
            ' With no resolver, the load does not fetch external DTDs or entities referenced by
            ' the file.
            doc.XmlResolver = Nothing
            doc.Load(FileConf)
            'si abrio tratamos de ver los valores que necesitamos
            Try
                Dim mxConf As New MxCL_ConfXML(FileConf)
                Dim strurl As String = mxConf.SQW(FileConf)
                respuesta = True
            Catch ex As Exception
                respuesta = False
            End Try
        Catch ex As Exception
            respuesta = False
        End Try
        Return respuesta
    End Function
    Private Sub ValidaImpresora()
        Dim Imprime As String
        Imprime = Valida_Valores_XML(FileConf, "IMPRESORA")
    End Sub

    Private Sub ValidaVerificacion()
        Dim flagverifica As String
        flagverifica = Valida_Valores_XML(FileConf, "SOLOVERIFICA")
    End Sub
    ''' <summary>
    ''' Adds MX01_PRESENCIA to MX01_PERSONAL when it is absent. An existing column is left as it is,
    ''' so repeated starts change nothing.
    ''' </summary>
    Private Sub Crea_MarcacionPresencia()
        Dim cn As OleDb.OleDbConnection
        cn = New OleDb.OleDbConnection
        cn.ConnectionString = strCon
        cn.Open()

        Dim objEstructura As MxCl_Estructura
        objEstructura = New MxCl_Estructura(cn)

        Dim ExisteTabla As String
        Dim ExisteColumna As String
        ExisteTabla = "MX01_PERSONAL"
        ExisteColumna = "MX01_PRESENCIA"

        If objEstructura.ExisteColumna(ExisteTabla, ExisteColumna) = False Then
            objEstructura.CrearColumna(ExisteTabla, ExisteColumna, "int null DEFAULT 0")
        End If

        cn.Close()
        objEstructura = Nothing
        cn = Nothing
    End Sub

    ''' <summary>
    ''' Adds MX03_ACOK to MX03_HUELLA. Only in the start that creates the column, it also sets the
    ''' column to 0 on every existing row, so those rows begin with a definite value. Later starts
    ''' skip both steps and leave values written since untouched.
    ''' </summary>
    Private Sub Crea_FlagSincronizacionHuella()
        Dim cn As OleDb.OleDbConnection
        cn = New OleDb.OleDbConnection
        cn.ConnectionString = strCon
        cn.Open()

        'PRIMERO HAY QUE CREAR EL CAMPO FLAG_SINCRONIDADA SI EXISTE CONTINUA CON EL UPDATE

        Dim objEstructura As MxCl_Estructura
        objEstructura = New MxCl_Estructura(cn)

        Dim ExisteTabla As String
        Dim ExisteColumna As String
        ExisteTabla = "MX03_HUELLA"
        ExisteColumna = "MX03_ACOK"

        If objEstructura.ExisteColumna(ExisteTabla, ExisteColumna) = False Then
            objEstructura.CrearColumna(ExisteTabla, ExisteColumna, " INT DEFAULT 0 ")

            Dim strsql As String
            Dim cmd As OleDbCommand

            strsql = "UPDATE " & ExisteTabla
            strsql = strsql & " SET MX03_ACOK=0    "

            cmd = New OleDbCommand(strsql, cn)
            cmd.ExecuteNonQuery()

            cmd.Dispose()
            cmd = Nothing

        End If

        cn.Close()
        objEstructura = Nothing
        cn = Nothing
    End Sub

    ''' <summary>
    ''' True when the fixed license text file sits in the executable folder. Only its presence is
    ''' checked, not its content.
    ''' </summary>
    Public Function Existe_Datos_Licencia() As Boolean
        Dim Resultado As Boolean = False
        Dim NombreFichero As String = "GrFingerLicenseAgreement.txt"
        Dim Ruta_Sistema As String = Application.StartupPath
        Dim Ruta_Unida As String

        Ruta_Unida = Ruta_Sistema & "\" & NombreFichero

        If File.Exists(Ruta_Unida) Then
            Resultado = True
        End If

        Return Resultado
    End Function
    ''' <summary>
    ''' True when IDPUNTO has non-blank text. A value made only of spaces counts as missing.
    ''' </summary>
    Public Function Existe_Datos_Xml() As Boolean
        Dim Id_Pto As String
        Id_Pto = ExtraerValoresXML(Mx_Def_Generales.FileConf, "IDPUNTO")
        If Id_Pto.Trim = "" Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Fills in missing shift times on events. It looks for live events tied to a live shift
    ''' assignment whose four MX13 shift times are all null but whose turn ID is set. For each one,
    ''' it copies Mx10_Fh1 to Mx10_Fh4 into those fields and stamps FECHAACTUALIZACION with
    ''' FechaServidor plus SegDistancia seconds. The connection must already be open. It returns
    ''' True unless an exception occurs, and a Nothing connection also returns True without doing
    ''' any work.
    ''' </summary>
    Private Function Corrector_TurnosNulos(ByVal objConeccion As OleDb.OleDbConnection, ByVal FechaServidor As DateTime, Optional ByVal SegDistancia As Integer = 0) As Boolean
        Dim blnError As Boolean = True
        Dim cmdUpdate As OleDb.OleDbCommand
        Dim DaReg As OleDb.OleDbDataAdapter
        Dim drReg As DataRow
        Dim StrSql As String
        Dim StrSqlUpdate As String
        Dim dtReg As DataTable

        Try
            ' The tabs and spaces inside the SQL only separate tokens; each table alias follows
            ' its tab.
            StrSql = "Select " & _
                     "Mx13.Mx13_Id," & _
                     "Mx10.Mx10_Fh1,Mx10.Mx10_Fh2," & _
                     "Mx10.Mx10_Fh3,Mx10.Mx10_Fh4" & _
                     " From Mx10_AsignacionTurno " & vbTab & "Mx10" & _
                     "        " & vbTab & "inner join Mx13_Reg_Evento" & vbTab & "Mx13 " & _
                     "        on (Mx13.Mx10_Asigturno=Mx10.Mx10_Id and " & _
                     " Mx13.Mx10_Asigturno is not null) " & _
                     " Where Mx13.Mx13_FH1_Turno is null and " & _
                     "          Mx13.Mx13_FH2_Turno is null and " & _
                     "          Mx13.Mx13_FH3_Turno is null and " & _
                     "          Mx13.Mx13_FH4_Turno is null and " & _
                     "          Mx13.Mx04_IDTurno is not null and " & _
                     "        Mx10.FechaEliminacion is null and " & _
                     "        Mx13.FechaEliminacion is null  "
            If Not objConeccion Is Nothing Then
                dtReg = New DataTable
                DaReg = New OleDb.OleDbDataAdapter(StrSql, objConeccion)
                DaReg.MissingSchemaAction = MissingSchemaAction.AddWithKey
                DaReg.Fill(dtReg)
                DaReg = Nothing
                If dtReg.Rows.Count > 0 Then
                    For Each drReg In dtReg.Rows()
                        ' OleDb binds ? placeholders by position, not by the @ names, so the Add
                        ' calls below must stay in the same order as the placeholders.
                        StrSqlUpdate = "Update Mx13_Reg_Evento " & vbTab & _
                                    vbTab & "Set MX13_FH1_TURNO=?, " & _
                                    "        MX13_FH2_TURNO=?, " & _
                                    "        MX13_FH3_TURNO=?, " & _
                                    "        MX13_FH4_TURNO=?, " & _
                                    vbTab & vbTab & " FECHAACTUALIZACION=? " & _
                                    " Where Mx13_Id=?  "
                        cmdUpdate = New OleDb.OleDbCommand(StrSqlUpdate, objConeccion)

                        cmdUpdate.Parameters.Add("@MX13_FH1_TURNO", drReg("Mx10_Fh1")).OleDbType = OleDb.OleDbType.Date
                        cmdUpdate.Parameters.Add("@MX13_FH2_TURNO", drReg("Mx10_Fh2")).OleDbType = OleDb.OleDbType.Date
                        cmdUpdate.Parameters.Add("@MX13_FH3_TURNO", drReg("Mx10_Fh3")).OleDbType = OleDb.OleDbType.Date
                        cmdUpdate.Parameters.Add("@MX13_FH4_TURNO", drReg("Mx10_Fh4")).OleDbType = OleDb.OleDbType.Date
                        ' For example, with SegDistancia 240, a server time of 10:00:00 is stored
                        ' as 10:04:00.
                        cmdUpdate.Parameters.Add("@FECHAACTUALIZACION", FechaServidor.AddSeconds(SegDistancia)).OleDbType = OleDb.OleDbType.Date
                        cmdUpdate.Parameters.Add("@Mx13_Id", drReg("Mx13_Id"))
                        ' Each row gets its own statement. An error on one row ends the loop
                        ' through the outer Catch, and rows updated before it stay changed.
                        cmdUpdate.ExecuteNonQuery()
                    Next
                End If
            End If
        Catch ex As Exception
            blnError = False
        End Try
        Return blnError
    End Function

#End Region
#Region " Borrado de de tablas al tener datos corruptos "

    ''' <summary>
    ''' Deletes every row of the named table but keeps the table itself. A name that MxCl_Estructura
    ''' reports as missing is skipped. The brackets let names containing spaces work in the DELETE.
    ''' </summary>
    Public Sub Eliminar_Tabla(ByVal Nombre_Tabla As String, ByRef Conexion_BD As OleDb.OleDbConnection)
        Dim Realizar_Borrado As Boolean = False
        Dim MxCmd_Borrado As OleDb.OleDbCommand
        Dim MxCl_Estructura_Tablas As MxCl_Estructura

        Dim Sql_Borrado As String

        MxCl_Estructura_Tablas = New MxCl_Estructura(Conexion_BD)

        Sql_Borrado = " DELETE FROM [" & Nombre_Tabla & "]"

        If MxCl_Estructura_Tablas.ExisteTabla(Nombre_Tabla) Then
            MxCmd_Borrado = New OleDb.OleDbCommand(Sql_Borrado, Conexion_BD)

            MxCmd_Borrado.ExecuteNonQuery()
            MxCmd_Borrado.Dispose()
            MxCmd_Borrado = Nothing
        End If
        MxCl_Estructura_Tablas = Nothing
    End Sub

    Public Function Traer_Tablas(ByRef Conexion_BD As OleDb.OleDbConnection) As Collection
        Dim Tabla As System.Data.DataTable
        Dim Vista As System.Data.DataView
        Dim Fila As System.Data.DataRow
        Dim Coleccion_Tablas As Collection

        ' The restriction array filters on a TABLE_TYPE of TABLE, which leaves out views and
        ' system tables. In this schema, column 2 is TABLE_NAME and column 3 is TABLE_TYPE, and
        ' the test in the loop repeats the same filter.
        Tabla = Conexion_BD.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
        Coleccion_Tablas = New Collection

        For Each Fila In Tabla.Rows
            If Fila.Item(3) = "TABLE" Then
                Coleccion_Tablas.Add(Fila.Item(2))
            End If
        Next

        Tabla.Dispose()
        Tabla = Nothing

        Return Coleccion_Tablas
    End Function
    ''' <summary>
    ''' Empties all user tables one by one, using the names from Traer_Tablas. The structure
    ''' remains, so the schema steps in Main still find the same tables. An error on one table
    ''' propagates and leaves the later tables full.
    ''' </summary>
    Public Sub Borrar_BaseDatos(ByRef Conexion_BD As OleDb.OleDbConnection)
        Dim Coleccion_Tablas As Collection
        Dim Nombre_Tabla As String
        Coleccion_Tablas = Traer_Tablas(Conexion_BD)
        For Each Nombre_Tabla In Coleccion_Tablas
            Eliminar_Tabla(Nombre_Tabla, Conexion_BD)
        Next
        Coleccion_Tablas = Nothing
    End Sub

#End Region
#Region " Funciones de verificacion"
    ''' <summary>
    ''' Returns False unless each of HTTP1 to HTTP4 and SHOWDIALOGSYNC appears as a direct child of
    ''' the root with non-empty text. It stops at the first key that fails. A file that cannot be
    ''' loaded also gives False. Nested elements and attributes are not examined.
    ''' </summary>
    Public Function VerificarFileConf() As Boolean
        Dim MxConfResult As Boolean = True
        Dim CamposId As New ArrayList
        CamposId.Add("HTTP1")
        CamposId.Add("HTTP2")
        CamposId.Add("HTTP3")
        CamposId.Add("HTTP4")
        CamposId.Add("SHOWDIALOGSYNC")

        Dim DocumentoXML As New XmlDocument
        Dim CampoId As String
        Dim ValoresCampo As Boolean
        Dim NodoXML As XmlNode

        Try
            'Abrir el archivo xml de configuracion
            DocumentoXML.XmlResolver = Nothing
            DocumentoXML.Load(FileConf)
            'Leer los valores 
            ValoresCampo = False
            For Each CampoId In CamposId 'Ciclar cada campo a verificar
                ValoresCampo = False
                ' If a key appears more than once, any occurrence with text is enough.
                For Each NodoXML In DocumentoXML.DocumentElement.ChildNodes
                    If (NodoXML.Name = CampoId) Then 'Es el que deseamos
                        If (NodoXML.InnerText <> "") Then 'Debe tener algo
                            ValoresCampo = True 'Es true si sale sin tener nada
                            Exit For
                        End If
                    End If
                Next NodoXML
                If (Not ValoresCampo) Then 'Si ya está en false, entonces no existe.. Salir y forzar a devolver false
                    MxConfResult = False
                    Exit For
                End If
            Next CampoId
            DocumentoXML = Nothing
        Catch ex As Exception
            'No se pudo leer la configuracion
            MxConfResult = False
        End Try
        Return MxConfResult
    End Function

    ''' <summary>
    ''' Copies the backup over FileConf and returns True. It returns False only when the backup file
    ''' is absent. Exceptions from the copy or the attribute calls propagate to the caller.
    ''' </summary>
    Public Function RestaurarFileConf(ByVal Ruta As String) As Boolean
        Dim Restaurar As Boolean
        RestaurarFileConf = False
        Restaurar = False
        If File.Exists(Ruta) Then
            If File.Exists(FileConf) Then
                ' File.Copy with overwrite fails on a read-only destination, and a previous
                ' restore leaves the config read-only, so the attribute is cleared first.
                File.SetAttributes(FileConf, FileAttributes.Normal)
            End If
            File.Copy(Ruta, FileConf, True)
            File.SetAttributes(FileConf, FileAttributes.ReadOnly)
            ' The second SetAttributes on Ruta replaces this one, leaving the backup both
            ' read-only and hidden.
            File.SetAttributes(Ruta, FileAttributes.ReadOnly)
            File.SetAttributes(Ruta, FileAttributes.ReadOnly Or FileAttributes.Hidden)
            Restaurar = True
            RestaurarFileConf = Restaurar
        End If
    End Function


    ''' <summary>
    ''' Creates backup copies only where none exist yet. An existing backup is never refreshed from
    ''' the current config, so it keeps the content it had when it was made. The BD folder is
    ''' created before any copy is written.
    ''' </summary>
    Public Sub VerificaCopiasConf()
        If File.Exists(FileConf) Then
            If Not Directory.Exists(DirWork & "/BD") Then
                Directory.CreateDirectory(DirWork & "/BD")
            End If
            If Not File.Exists(FileConfBck) Then
                CopiaArchivo(FileConf, FileConfBck)
            End If
            If Not File.Exists(FileConfBck2) Then
                CopiaArchivo(FileConf, FileConfBck2)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes a new config with a DATASET root and empty child nodes, with NEWVERSION set to
    ''' VersionSW and both SOLOVERIFICA and SHOWDIALOGSYNC set to 0. It returns True only if the
    ''' save succeeds. The HTTP nodes stay empty, so VerificarFileConf() rejects such a file until
    ''' they are filled, while VerificarFileConf(path) accepts it.
    ''' </summary>
    Private Function CrearConfig() As Boolean
        Dim Elemento_Padre As XmlElement
        Dim Elemento_Hijo As XmlElement
        Dim Declaracion As Object
        Dim Raiz As Object

        CrearConfig = False

        Try
            Raiz = New XmlDocument

            Declaracion = Raiz.CreateXmlDeclaration("1.0", "utf-8", Nothing)
            Elemento_Padre = Raiz.CreateElement("DATASET")
            ' The document has no root element yet, so the reference node is Nothing. InsertBefore
            ' then appends, and the declaration ends up ahead of the root added on the next line.
            Raiz.InsertBefore(Declaracion, Raiz.DocumentElement)
            Raiz.AppendChild(Elemento_Padre)
            Elemento_Hijo = Raiz.CreateNode(XmlNodeType.Element, "PROTOCOLO", "")

            'Tipo de protocolo http
            Elemento_Padre.AppendChild(Elemento_Hijo)
            Elemento_Hijo = Raiz.CreateNode(XmlNodeType.Element, "HTTP1", "")

            Elemento_Padre.AppendChild(Elemento_Hijo)
            Elemento_Hijo = Raiz.CreateNode(XmlNodeType.Element, "HTTP2", "")

            Elemento_Padre.AppendChild(Elemento_Hijo)
            Elemento_Hijo = Raiz.CreateNode(XmlNodeType.Element, "HTTP3", "")

            Elemento_Padre.AppendChild(Elemento_Hijo)
            Elemento_Hijo = Raiz.CreateNode(XmlNodeType.Element, "HTTP4", "")

            Elemento_Padre.AppendChild(Elemento_Hijo)
            Elemento_Hijo = Raiz.CreateNode(XmlNodeType.Element, "IDCLIENTE", "")

            Elemento_Padre.AppendChild(Elemento_Hijo)
            Elemento_Hijo = Raiz.CreateNode(XmlNodeType.Element, "IDPUNTO", "")

            Elemento_Padre.AppendChild(Elemento_Hijo)
            Elemento_Hijo = Raiz.CreateNode(XmlNodeType.Element, "NEWVERSION", "")
            Elemento_Hijo.InnerText = VersionSW

            Elemento_Padre.AppendChild(Elemento_Hijo)
            Elemento_Hijo = Raiz.CreateNode(XmlNodeType.Element, "IMPRESORA", "")

            Elemento_Padre.AppendChild(Elemento_Hijo)
            Elemento_Hijo = Raiz.CreateNode(XmlNodeType.Element, "SOLOVERIFICA", "")
            ' Assigning the number 0 to InnerText stores the text "0" through implicit conversion.
            Elemento_Hijo.InnerText = 0

            Elemento_Padre.AppendChild(Elemento_Hijo)
            Elemento_Hijo = Raiz.CreateNode(XmlNodeType.Element, "SHOWDIALOGSYNC", "")
            Elemento_Hijo.InnerText = 0

            Elemento_Padre.AppendChild(Elemento_Hijo)
            Raiz.Save(FileConf)

            CrearConfig = True
        Catch ex As Exception

        End Try


    End Function
    ''' <summary>
    ''' Performs the same check as the parameterless version, but on the given path and only for
    ''' SHOWDIALOGSYNC and SOLOVERIFICA.
    ''' </summary>
    Public Function VerificarFileConf(ByVal sFileConf As String) As Boolean
        Dim MxConfResult As Boolean = True
        Dim CamposId As New ArrayList
        CamposId.Add("SHOWDIALOGSYNC")
        CamposId.Add("SOLOVERIFICA")
        Dim DocumentoXML As New XmlDocument
        Dim CampoId As String
        Dim ValoresCampo As Boolean
        Dim NodoXML As XmlNode

        Try
            'Abrir el archivo xml de configuracion
            DocumentoXML.XmlResolver = Nothing
            DocumentoXML.Load(sFileConf)
            'Leer los valores 
            ValoresCampo = False
            For Each CampoId In CamposId 'Ciclar cada campo a verificar
                ValoresCampo = False
                For Each NodoXML In DocumentoXML.DocumentElement.ChildNodes
                    If (NodoXML.Name = CampoId) Then 'Es el que deseamos
                        If (NodoXML.InnerText <> "") Then 'Debe tener algo
                            ValoresCampo = True 'Es true si sale sin tener nada
                            Exit For
                        End If
                    End If
                Next NodoXML
                If (Not ValoresCampo) Then 'Si ya está en false, entonces no existe.. Salir y forzar a devolver false
                    MxConfResult = False
                    Exit For
                End If
            Next CampoId
            DocumentoXML = Nothing
        Catch ex As Exception
            'No se pudo leer la configuracion
            MxConfResult = False
        End Try
        Return MxConfResult
    End Function
#End Region
#Region " Poner DispondibleEmpleado a Todos los turnos"

    ''' <summary>
    ''' Adds MX04_DESCUENTO, with a default of 0, and one nullable integer per weekday, LUN through
    ''' DOM, to MX04_TURNO. Each column is checked on its own, so a table missing only some of them
    ''' gets just those.
    ''' </summary>
    Private Sub Crea_CamposenTurno()
        Dim cn As OleDb.OleDbConnection
        cn = New OleDb.OleDbConnection
        cn.ConnectionString = strCon
        cn.Open()

        Dim objEstructura As MxCl_Estructura
        objEstructura = New MxCl_Estructura(cn)

        Dim ExisteTabla As String
        Dim ExisteColumna As String
        ExisteTabla = "MX04_TURNO"
        ExisteColumna = "MX04_DESCUENTO"

        If objEstructura.ExisteColumna(ExisteTabla, ExisteColumna) = False Then
            objEstructura.CrearColumna(ExisteTabla, ExisteColumna, "int DEFAULT 0")
        End If
        ExisteColumna = "MX04_LUNHRDISC"
        If objEstructura.ExisteColumna(ExisteTabla, ExisteColumna) = False Then
            objEstructura.CrearColumna(ExisteTabla, ExisteColumna, "int NULL")
        End If
        ExisteColumna = "MX04_MARHRDISC"
        If objEstructura.ExisteColumna(ExisteTabla, ExisteColumna) = False Then
            objEstructura.CrearColumna(ExisteTabla, ExisteColumna, "int NULL")
        End If
        ExisteColumna = "MX04_MIEHRDISC"
        If objEstructura.ExisteColumna(ExisteTabla, ExisteColumna) = False Then
            objEstructura.CrearColumna(ExisteTabla, ExisteColumna, "int NULL")
        End If
        ExisteColumna = "MX04_JUEHRDISC"
        If objEstructura.ExisteColumna(ExisteTabla, ExisteColumna) = False Then
            objEstructura.CrearColumna(ExisteTabla, ExisteColumna, "int NULL")
        End If
        ExisteColumna = "MX04_VIEHRDISC"
        If objEstructura.ExisteColumna(ExisteTabla, ExisteColumna) = False Then
            objEstructura.CrearColumna(ExisteTabla, ExisteColumna, "int NULL")
        End If
        ExisteColumna = "MX04_SABHRDISC"
        If objEstructura.ExisteColumna(ExisteTabla, ExisteColumna) = False Then
            objEstructura.CrearColumna(ExisteTabla, ExisteColumna, "int NULL")
        End If
        ExisteColumna = "MX04_DOMHRDISC"
        If objEstructura.ExisteColumna(ExisteTabla, ExisteColumna) = False Then
            objEstructura.CrearColumna(ExisteTabla, ExisteColumna, "int NULL")
        End If
        cn.Close()
        objEstructura = Nothing
        cn = Nothing
    End Sub
#End Region
#Region "Funciones para manejar las horas que descuenta un evento como HrDisp"
    ''' <summary>
    ''' Adds a nullable MX10_HRDISC to MX10_ASIGNACIONTURNO when it is absent.
    ''' </summary>
    Private Sub Crea_Campos_HRDISC_Asigturno()
        Dim cn As OleDb.OleDbConnection
        cn = New OleDb.OleDbConnection
        cn.ConnectionString = strCon
        cn.Open()

        Dim objEstructura As MxCl_Estructura
        objEstructura = New MxCl_Estructura(cn)

        Dim ExisteTabla As String
        Dim ExisteColumna As String
        ExisteTabla = "MX10_ASIGNACIONTURNO"
        ExisteColumna = "MX10_HRDISC"

        If objEstructura.ExisteColumna(ExisteTabla, ExisteColumna) = False Then
            objEstructura.CrearColumna(ExisteTabla, ExisteColumna, "int NULL")
        End If
        cn.Close()
        objEstructura = Nothing
        cn = Nothing
    End Sub
    ''' <summary>
    ''' Adds a nullable MX13_HRDISC to MX13_REG_EVENTO when it is absent.
    ''' </summary>
    Private Sub Crea_Campo_HRDISC_RegEvento()
        Dim cn As OleDb.OleDbConnection
        cn = New OleDb.OleDbConnection
        cn.ConnectionString = strCon
        cn.Open()

        Dim objEstructura As MxCl_Estructura
        objEstructura = New MxCl_Estructura(cn)

        Dim ExisteTabla As String
        Dim ExisteColumna As String
        ExisteTabla = "MX13_REG_EVENTO"
        ExisteColumna = "MX13_HRDISC"

        If objEstructura.ExisteColumna(ExisteTabla, ExisteColumna) = False Then
            objEstructura.CrearColumna(ExisteTabla, ExisteColumna, "int NULL")
        End If
        cn.Close()
        objEstructura = Nothing
        cn = Nothing
    End Sub
#End Region
#Region "Crear Tabla Mx22_Justificacion"
    ''' <summary>
    ''' Clears the database file's attributes before opening it. Then, if the table is missing, it
    ''' creates MX22_JUSTIFICACION with MX22_ID as the primary key. MX22_OBS is NOT NULL, so any
    ''' insert must supply a value for it.
    ''' </summary>
    Private Sub CreaTabla_MX22_JUSTIFICACION()
        File.SetAttributes(FileBD, FileAttributes.Normal)
        Dim cn As OleDb.OleDbConnection
        cn = New OleDb.OleDbConnection
        cn.ConnectionString = strCon
        cn.Open()
        Dim objEstructura As New MxCl_Estructura(cn)
        If Not objEstructura.ExisteTabla("MX22_JUSTIFICACION") Then
            Dim sql_crearTabla As String
            Dim cmd_CrearTabla As OleDb.OleDbCommand

            sql_crearTabla = "CREATE TABLE [MX22_JUSTIFICACION](MX22_ID DECIMAL, "
            sql_crearTabla = sql_crearTabla & "MX00_IDCLIENTE INT NULL,"
            sql_crearTabla = sql_crearTabla & "MX14_ID INT NULL,"
            sql_crearTabla = sql_crearTabla & "MX01_ID INT NULL,"
            sql_crearTabla = sql_crearTabla & "MX22_FECHA1 DATETIME NULL,"
            sql_crearTabla = sql_crearTabla & "MX22_FECHA2 DATETIME NULL,"
            sql_crearTabla = sql_crearTabla & "MX22_OBS TEXT(100) NOT NULL, "
            sql_crearTabla = sql_crearTabla & "FECHAELIMINACION DATETIME NULL,"
            sql_crearTabla = sql_crearTabla & "FECHAACTUALIZACION DATETIME NULL,"
            sql_crearTabla = sql_crearTabla & "CONSTRAINT table2_PK PRIMARY KEY(MX22_ID)); "

            cmd_CrearTabla = New OleDb.OleDbCommand(sql_crearTabla, cn)
            cmd_CrearTabla.ExecuteNonQuery()
        End If
        cn.Close()
        objEstructura = Nothing
        objEstructura = Nothing
        cn = Nothing
    End Sub
#End Region
#Region "Arregla Tabla para los nombres de los turnos puedan medir 14 caracteres"
    ''' <summary>
    ''' Widens MX04_NOMBRE to TEXT(14) when its maximum length is under 14. A longer column is never
    ''' shrunk, and a missing column is left alone.
    ''' </summary>
    Private Sub Corregir_NombreTurnos()
        Dim cn As OleDb.OleDbConnection
        cn = New OleDb.OleDbConnection
        cn.ConnectionString = strCon
        cn.Open()

        Dim objEstructura As MxCl_Estructura
        objEstructura = New MxCl_Estructura(cn)

        Dim ExisteTabla As String
        Dim ExisteColumna As String
        ExisteTabla = "MX04_TURNO"
        ExisteColumna = "MX04_NOMBRE"

        If objEstructura.ExisteColumna(ExisteTabla, ExisteColumna) Then
            ' For example, a TEXT(10) column reports a MaxLength of 10 and is altered, while a
            ' TEXT(20) column is kept.
            If objEstructura.TraerColumna(ExisteTabla, ExisteColumna).MaxLength < 14 Then
                objEstructura.AlterarColumna(ExisteTabla, ExisteColumna, "TEXT(14)")
            End If
        End If
        cn.Close()
        objEstructura = Nothing
        cn = Nothing
    End Sub
#End Region
#Region "Crear SubMenu Marcacion por Clave"
    ''' <summary>
    ''' Adds MX01_MARCACIONCLAVE, with a default of 0, to MX01_PERSONAL when it is absent.
    ''' </summary>
    Private Sub Corregir_MarcacionClave()
        Dim cn As OleDb.OleDbConnection
        cn = New OleDb.OleDbConnection
        cn.ConnectionString = strCon
        cn.Open()

        Dim objEstructura As MxCl_Estructura
        objEstructura = New MxCl_Estructura(cn)

        Dim ExisteTabla As String
        Dim ExisteColumna As String
        ExisteTabla = "MX01_PERSONAL"
        ExisteColumna = "MX01_MARCACIONCLAVE"

        If Not objEstructura.ExisteColumna(ExisteTabla, ExisteColumna) Then
            objEstructura.CrearColumna(ExisteTabla, ExisteColumna, " int null DEFAULT 0")
        End If

        cn.Close()
        objEstructura = Nothing
        cn = Nothing

    End Sub
#End Region
#Region "Modifica a Texto(20) el campo Cod_Empleado"
    ''' <summary>
    ''' Converts MX01_CODEMPLEADO to TEXT(20) when its .NET type is not String, as with a numeric
    ''' column. A text column of any length is left as it is. The file attributes are cleared first,
    ''' as in CreaTabla_MX22_JUSTIFICACION.
    ''' </summary>
    Private Sub Alter_Columna_CodEmpleado()
        File.SetAttributes(FileBD, FileAttributes.Normal)
        Dim cn As OleDb.OleDbConnection
        cn = New OleDb.OleDbConnection
        cn.ConnectionString = strCon
        cn.Open()
        Dim objEstructura As New MxCl_Estructura(cn)

        If objEstructura.TraerColumna("MX01_PERSONAL", "MX01_CODEMPLEADO").DataType.ToString <> "System.String" Then
            objEstructura.AlterarColumna("MX01_PERSONAL", "MX01_CODEMPLEADO", "TEXT(20)")
        End If
        cn.Close()
        cn = Nothing
    End Sub

    ''' <summary>
    ''' Adds a nullable date column MX01_FHUSOHUELLA to MX01_PERSONAL when it is absent.
    ''' </summary>
    Private Sub Corregir_TablaPersonaCampoUsoHuella()
        Dim cn As OleDb.OleDbConnection
        cn = New OleDb.OleDbConnection
        cn.ConnectionString = strCon
        cn.Open()

        Dim objEstructura As MxCl_Estructura
        objEstructura = New MxCl_Estructura(cn)

        Dim ExisteTabla As String
        Dim ExisteColumna As String
        ExisteTabla = "MX01_PERSONAL"
        ExisteColumna = "MX01_FHUSOHUELLA"

        If Not objEstructura.ExisteColumna(ExisteTabla, ExisteColumna) Then
            objEstructura.CrearColumna(ExisteTabla, ExisteColumna, " DATETIME NULL")
        End If
        cn.Close()
        objEstructura = Nothing
        cn = Nothing

    End Sub

    ''' <summary>
    ''' Adds a nullable date column MX03_FHUSOHUELLA to MX03_HUELLA when it is absent.
    ''' </summary>
    Private Sub Corregir_TablaHuellasCampoUsoHuella()
        Dim cn As OleDb.OleDbConnection
        cn = New OleDb.OleDbConnection
        cn.ConnectionString = strCon
        cn.Open()

        Dim objEstructura As MxCl_Estructura
        objEstructura = New MxCl_Estructura(cn)

        Dim ExisteTabla As String
        Dim ExisteColumna As String
        ExisteTabla = "MX03_HUELLA"
        ExisteColumna = "MX03_FHUSOHUELLA"

        If Not objEstructura.ExisteColumna(ExisteTabla, ExisteColumna) Then
            objEstructura.CrearColumna(ExisteTabla, ExisteColumna, " DATETIME NULL")
        End If
        cn.Close()
        objEstructura = Nothing
        cn = Nothing

    End Sub


    ''' <summary>
    ''' Reports whether a SELECT count(*) on the name runs. It returns True when the query succeeds
    ''' and False on any exception, so a missing table and any other query error look the same. The
    ''' name is inserted without brackets, so a name containing spaces also returns False. No return
    ''' type is declared, so callers receive an Object holding a Boolean.
    ''' </summary>
    Public Function ExisteTabla(ByVal Nombre As String, ByRef cnbase As OleDb.OleDbConnection)
        Dim MxStr_Sql As String
        Dim MxDa_Huellas As OleDb.OleDbDataAdapter
        Dim MxDt_Huellas As New DataTable

        Try
            With MxDt_Huellas
                MxStr_Sql = "  SELECT count(*) "
                MxStr_Sql &= " FROM  " & Nombre & ""
                MxDa_Huellas = New OleDb.OleDbDataAdapter(MxStr_Sql, cnbase)
                MxDa_Huellas.MissingSchemaAction = MissingSchemaAction.AddWithKey
                MxDa_Huellas.Fill(MxDt_Huellas)
                Return True

            End With
        Catch ex As Exception
            Return False
        End Try

    End Function


#End Region
End Module
