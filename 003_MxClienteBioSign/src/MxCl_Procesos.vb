Option Strict Off
Option Explicit On

Imports System.Timers
Imports OleDb
Imports ADODB

''' <summary>
''' Runs a point client's periodic maintenance cycle: TimerProceso fires, its handler stops the
''' timer, checks the running instance against the one the first configured server reports, and then
''' runs a fixed chain of steps in order. Each step has its own Try, so a failure is logged with the
''' step number and the next step still runs. Both timers are synchronized with the hidden updater
''' form, so their handlers run on that form's thread and one cycle cannot start while another is
''' still in progress. In the normal path Actualizador restarts the cycle timer, either at once or
''' when the updater window is closed or auto-hidden. The same class also holds helpers that check
''' fingerprint integrity, load recent fingerprints into memory and drain the mini-thread queue.
''' </summary>
Public Class MxCl_Procesos
    ''' <summary>
    ''' Cycle timer. The Elapsed handler stops it at entry, and the Actualizador path or the updater
    ''' window's close starts it again, so cycles never overlap.
    ''' </summary>
    Private WithEvents TimerProceso As System.Timers.Timer
    ''' <summary>
    ''' Hidden updater window. Its CerrarVentana and Actualizar events are handled below, and it is
    ''' the SynchronizingObject that both timers marshal their Elapsed events onto.
    ''' </summary>
    Public WithEvents frmActualizador As MxFr_Actualizador
    ''' <summary>
    ''' Auto-hide timer for the updater window, built with 20000 ms. It is started when the window
    ''' is shown, and when it fires the window is hidden and the cycle timer resumes.
    ''' </summary>
    Private WithEvents TimerApagadoActualizador As System.Timers.Timer
    ''' <summary>
    ''' Service paths are appended to Mx_Def_Generales.VarDireccion plus a host from HttpColeccion
    ''' to form the full web service URL.
    ''' </summary>
    Private URLPagina As String = "/WebService/MxWs_LogFile.asmx"
    Private URLPagina_borra_reg As String = "/WebService/MxWs_BorraRegistros.asmx"
    Private URLFechas As String = "/WebService/MxWs_ValidadoresFecha.asmx"
    Private Const SegApagadoActualizador As Long = 20
    Public bCompactar As Boolean = False

    Public Sub New()
        Me.frmActualizador = New MxFr_Actualizador
        ' 20000 ms gives the updater window 20 seconds on screen before ApagarActualizador hides
        ' it.
        Me.TimerApagadoActualizador = New System.Timers.Timer(20000)

        ' The interval is in milliseconds and the configuration holds seconds. For example,
        ' MX18_P7 = 300 gives 300000 ms, and the 120-second fallback gives 120000 ms. The timer is
        ' not started here; EncenderTimer starts it.
        Me.TimerProceso = New System.Timers.Timer(SegundosparaSincronizar() * 1000)
        ' Showing and then hiding the form forces its window handle to exist. Timer marshalling
        ' through SynchronizingObject and the later Handle.ToInt32 calls both depend on that
        ' handle.
        Me.frmActualizador.Show()
        Me.frmActualizador.Hide()
        Me.TimerProceso.SynchronizingObject = Me.frmActualizador
        Me.TimerApagadoActualizador.SynchronizingObject = Me.frmActualizador

    End Sub

    ''' <summary>
    ''' Each handler step is a separate Try block, so the step numbers in the log messages match the
    ''' order of the calls below.
    ''' </summary>
    Private Sub TimerProceso_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerProceso.Elapsed

        Dim conf As MxStdBioSign.MxCL_ConfXML

        ' Stopping first keeps a slow cycle from being re-entered by the next tick, since a
        ' System.Timers.Timer keeps raising Elapsed until stopped.
        TimerProceso.Stop()

        ' The interval is re-read on every tick, so a changed MX18_P7 applies from the next cycle
        ' without a restart.
        TimerProceso.Interval = SegundosparaSincronizar() * 1000


        Try

            Dim confWS As New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)

            Dim instancia_serv As Long = 0

            Dim ws_Fechas As New MxWs_ValidadoresFecha.MxWs_ValidadoresFecha

            ws_Fechas.Timeout = 5000

            ' Only the first host is asked, because the loop exits unconditionally. If
            ' HttpColeccion is empty, instancia_serv stays 0 and is compared as 0.
            For Each host As String In confWS.HttpColeccion
                ws_Fechas.Url = Mx_Def_Generales.VarDireccion & host & URLFechas


                instancia_serv = ws_Fechas.TraerInstanciaPunto(confWS.IDPunto, Mx_Def_Generales.PassCliente)
                Exit For
            Next


            ' A mismatch means the server has registered another instance for this point, so this
            ' one logs, notifies and shuts down. Application.Exit does not end this method, so the
            ' remaining steps below still run.
            If Mx_Def_Generales.NumeroInstancia <> instancia_serv Then


                confWS.EscribirLogs("Se cerrara la aplicacion por no coincidir la instancia " & Mx_Def_Generales.NumeroInstancia & " con la instancia registrada " & instancia_serv, 1)
                ' A failed notification is ignored so the shutdown still happens.
                Try
                    ws_Fechas.NotificaCierreInstanciaPunto(confWS.IDPunto, Mx_Def_Generales.PassCliente, Mx_Def_Generales.NumeroInstancia)
                Catch ex As Exception

                End Try

                Application.Exit()

            End If


        Catch ex As Exception

        End Try

        ' The configuration is loaded a second time here because every step's error log needs it.
        Try
            conf = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
        Catch ex As Exception
            ' Without the configuration no step can run nor log: the cycle waits for the next tick.
            EscribirLogAux(Mx_Def_Generales.DirLog, "TRAMPA1", 1)
            TimerProceso.Start()
            Exit Sub
        End Try


        Try
            ' When the point is not valid, RunAppBioSign.exe is launched with -Run and End
            ' terminates this process at once. The path is quoted because it may contain spaces.
            If Not Mx_Def_Generales.PuntoEsValido Then
                Shell("""" & Mx_Def_Generales.DirWork & "\RunAppBioSign.exe"" -Run")
                End
            End If
        Catch ex As Exception
            conf.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error en el Paso -1 de los procesos automaticos", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error en la sincronización.", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
        End Try


        Try
            ForzarRepararBase()
        Catch ex As Exception
            conf.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error en el Paso 0 de los procesos automaticos", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error el Metodo de Forzado de Reparacion de Base.", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
        End Try

        Try
            Sincronizar()
        Catch ex As Exception
            conf.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error en el Paso 1 de los procesos automaticos", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error en la sincronización.", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
        End Try


        Try
            ActualizarTolerancia()
        Catch ex As Exception
            conf.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error en el Paso 2 de los procesos automaticos", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error en la Actualización de Tolererancia.", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
        End Try


        Try
            DescargaLog()
        Catch ex As Exception
            conf.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error en el Paso 3 de los procesos automaticos", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error en la descarga de Log.", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
        End Try


        Try
            BorraAsignaciondeTurno()
        Catch ex As Exception
            conf.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error en el Paso 4 de los procesos automaticos", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error en el Borrado de Registros.", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
        End Try

        Try
            FechaHorasTablaPunto()
        Catch ex As Exception
            conf.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error en el Paso 5 de los procesos automaticos", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error Envío FechaHoraPunto, actualiza horas en tabla de punto", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
        End Try


        Try
            ForzarActualizacion()
        Catch ex As Exception
            conf.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error en el Paso 6 de los procesos automaticos", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error el Metodo de Forzado de Actualizacion.", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
        End Try

        Try
            LeerFechaHoraReinicio()
        Catch ex As Exception
            conf.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error en el Paso 7 de los procesos automaticos", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error en la actualizacion de Control de reinicio.", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
        End Try

        Try
            ' This step either restarts TimerProceso or leaves it stopped while the updater window
            ' is visible. Because the next Elapsed is marshalled to the form thread, it cannot run
            ' until this handler returns.
            Actualizador()
        Catch ex As Exception
            conf.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error en el Paso 8 de los procesos automaticos", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error en el actualizador.", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
        End Try

        Try
            FechasdeProceso()
        Catch ex As Exception
            conf.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error en el Paso 9 de los procesos automaticos", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error en la subida de fechas de Proceso.", 1)
            conf.EscribirLog(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
        End Try


        ' The configuration is released and a collection is forced at the end of each cycle.
        Try
            conf = Nothing
            GC.Collect()
        Catch ex As Exception
            conf.EscribirLog(Mx_Def_Generales.DirLog, "TRAMPA2", 1)
        End Try

    End Sub


    ''' <summary>
    ''' Starts the periodic cycle. The constructor only configures the timer.
    ''' </summary>
    Public Sub EncenderTimer()
        Me.TimerProceso.Start()

    End Sub

    Public Sub ApagarTimer()
        Me.TimerProceso.Stop()
    End Sub

    ''' <summary>
    ''' Repairs local fingerprints whose stored CRC32 does not match their data. The IDs of the bad
    ''' rows are sent to every configured host, and each returned row overwrites the local one
    ''' through MxCl_Huella.actualizar_Huella on the same open connection.
    ''' </summary>
    Public Sub Corrector_Huella()

        Dim objConexion As OleDbConnection
        Dim ip As String = ""
        Dim HuellasMal As ArrayList
        Dim Variable As Object
        Dim ClaseHuella As MxCl_Huella
        Dim Conf As MxStdBioSign.MxCL_ConfXML = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)

        objConexion = New OleDbConnection
        objConexion.ConnectionString = strCon
        objConexion.Open()

        'Se realiza la validacion de la huella  por medio de CRC32
        'para garantizar la integridad de los datos
        HuellasMal = barrido_CRC32(objConexion)


        Dim DataSetHuellas As DataSet
        Dim Dt_Huellas As DataTable
        Dim Dr_Huella As DataRow
        Dim HuellaID As Long
        Dim HuellasMalStr As String = ""
        Dim WsSincronizaHuella As MxWs_Huella.MxWs_SincronizaHuella

        ' A Nothing list (scan failed or connection closed) and an empty list both skip the web
        ' request entirely.
        If Not IsNothing(HuellasMal) Then
            If HuellasMal.Count > 0 Then
                ' Convertimos en String la collecion de IDS
                For Each Variable In HuellasMal
                    ' The element arrives as Object and is converted to Long here, which Option
                    ' Strict Off allows.
                    HuellaID = Variable
                    HuellasMalStr = HuellasMalStr & HuellaID & ","
                Next
                ' Eliminamos la Coma final.
                If HuellasMalStr <> "" Then HuellasMalStr = Left(HuellasMalStr, Len(HuellasMalStr) - 1)

                WsSincronizaHuella = New MxWs_Huella.MxWs_SincronizaHuella
                ' Aqui Realizo la petición de las huellas al servidor mediante WebService
                For Each ip In Conf.HttpColeccion
                    WsSincronizaHuella.Url = Mx_Def_Generales.VarDireccion & ip & "/webservice/MxWs_SincronizaHuella.asmx"
                    ' The reply is a compressed DataSet. Its rows must carry MX03_ID and
                    ' MX03_HUELLA, and every table in it is applied.
                    DataSetHuellas = MxStdBioSign.MxCL_Compresion.DecompressDataSet(WsSincronizaHuella.Bajar_Huellas(Mx_Def_Generales.NumPunto, Mx_Def_Generales.PassCliente, HuellasMalStr))

                    For Each Dt_Huellas In DataSetHuellas.Tables
                        For Each Dr_Huella In Dt_Huellas.Rows
                            ClaseHuella = New MxCl_Huella
                            ClaseHuella.actualizar_Huella(Dr_Huella("MX03_ID"), Dr_Huella("MX03_HUELLA"), objConexion)
                            ClaseHuella = Nothing
                        Next
                    Next
                Next ip

                WsSincronizaHuella = Nothing
            End If
        End If


        objConexion.Close()
        objConexion.Dispose()
        objConexion = Nothing

    End Sub


    ''' <summary>
    ''' Loads the whole MX03_HUELLA table and returns the MX03_ID of every row whose stored
    ''' MX03_CRC32 does not match the checksum of MX03_HUELLA. It returns Nothing if the connection
    ''' is not open or any error occurs. A null MX03_CRC32 cannot convert to Long, so it throws
    ''' inside the loop and the whole scan returns Nothing.
    ''' </summary>
    Private Function barrido_CRC32(ByRef objConexion As OleDbConnection) As ArrayList
        ' Proposito: Devuelve la lista con el id de las Huellas malas por medio de CRC32
        '            para garantizar la integridad de los datos

        Dim query As String = ""
        Dim adapHuella As OleDbDataAdapter
        Dim DrHuella As DataRow
        Dim dtHuella As DataTable
        Dim ListadoFallas As ArrayList

        Try
            If objConexion.State = ConnectionState.Open Then

                ' Consultamos las huellas por fechas
                query = " Select * From MX03_HUELLA "
                dtHuella = New DataTable

                adapHuella = New OleDbDataAdapter(query, objConexion)
                ' AddWithKey loads the primary key along with the schema.
                adapHuella.MissingSchemaAction = MissingSchemaAction.AddWithKey
                adapHuella.Fill(dtHuella)
                adapHuella.Dispose()
                adapHuella = Nothing

                ' Realizamos el Proceso de Validacion CRC32
                ListadoFallas = New ArrayList
                For Each DrHuella In dtHuella.Rows
                    ' A row counts as bad when validar_CRC32 returns False, which includes
                    ' failures while computing the checksum.
                    If Not validar_CRC32(DrHuella("MX03_CRC32"), DrHuella("MX03_HUELLA")) Then
                        ListadoFallas.Add(DrHuella("MX03_ID"))
                    End If
                Next

            End If
        Catch ex As Exception
            ListadoFallas = Nothing
        End Try

        Return ListadoFallas

    End Function

    ''' <summary>
    ''' Compares an expected checksum with the one GetCRC32 computes for the fingerprint value. Any
    ''' exception while computing gives False, so the row is treated as damaged and requested again.
    ''' </summary>
    Private Function validar_CRC32(ByVal CRC32 As Long, ByVal Huella As Object) As Boolean
        Dim Resultado As Boolean = False
        Dim OCRC32 As PrilaVia.CRC32

        Try
            OCRC32 = New PrilaVia.CRC32
            If CRC32 = OCRC32.GetCRC32(Huella) Then Resultado = True
            OCRC32 = Nothing
        Catch ex As Exception
            Resultado = False
        End Try

        validar_CRC32 = Resultado
    End Function

    ''' <summary>
    ''' Asks the hosts in order whether this point must force an update, passing the running version
    ''' and the configured upgrade version, and stores the answer in FlagForzarUp. A host that
    ''' throws sets the flag to False and the next host is tried. The first answer stops the loop,
    ''' so the flag ends False if every host fails and is left unchanged if there are no hosts.
    ''' </summary>
    Public Sub ForzarActualizacion()

        'Variables de Mensaje
        Dim Vuelta As Boolean = False
        Dim Direccion As String
        Dim MiConf As MxStdBioSign.MxCL_ConfXML
        Dim ws_Fechas As New MxWs_ValidadoresFecha.MxWs_ValidadoresFecha
        MiConf = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)

        For Each Direccion In MiConf.HttpColeccion
            Try

                ws_Fechas.Url = Mx_Def_Generales.VarDireccion & Direccion & URLFechas
                If ws_Fechas.GetFozarActualizar(Mx_Def_Generales.VersionSW, MiConf.VersionUpgrade, Mx_Def_Generales.NumPunto, Mx_Def_Generales.PassCliente) Then
                    Mx_Def_Generales.FlagForzarUp = True
                Else
                    Mx_Def_Generales.FlagForzarUp = False
                End If
                Vuelta = True
            Catch ex As Exception
                Vuelta = False
                Mx_Def_Generales.FlagForzarUp = False
            End Try
            If Vuelta Then
                Exit For
            End If
        Next Direccion

    End Sub

    ''' <summary>
    ''' Same host-by-host pattern as ForzarActualizacion, but the answer goes to FlagForzarBD. The
    ''' first host that answers wins, and a failing host resets the flag to False before the next
    ''' one is tried.
    ''' </summary>
    Public Sub ForzarRepararBase()

        'Variables de Mensaje
        Dim Vuelta As Boolean = False
        Dim Direccion As String
        Dim MiConf As MxStdBioSign.MxCL_ConfXML
        Dim ws_Fechas As New MxWs_ValidadoresFecha.MxWs_ValidadoresFecha
        MiConf = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
        For Each Direccion In MiConf.HttpColeccion
            Try
                ws_Fechas.Url = Mx_Def_Generales.VarDireccion & Direccion & URLFechas
                If ws_Fechas.GetForzarRepararBD(Mx_Def_Generales.NumPunto, Mx_Def_Generales.PassCliente) Then
                    Mx_Def_Generales.FlagForzarBD = True
                Else
                    Mx_Def_Generales.FlagForzarBD = False
                End If
                Vuelta = True
            Catch ex As Exception
                Vuelta = False
                Mx_Def_Generales.FlagForzarBD = False
            End Try
            If Vuelta Then
                Exit For
            End If
        Next Direccion

    End Sub

    ''' <summary>
    ''' Downloads release information, then compares the running version with the configured upgrade
    ''' version. A difference shows the updater window on top with its 20-second auto-hide, leaving
    ''' TimerProceso stopped until the window is hidden. Equal versions or an error restart the
    ''' cycle timer immediately.
    ''' </summary>
    Private Sub Actualizador()
        'Proposito: Metodo General que lanza todos los SYNC


        Dim Conf As MxStdBioSign.MxCL_ConfXML = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)

        Try

            'Download Version info
            Download_Version()

            'COMPARE VERSION VS UPGRADE.
            If Mx_Def_Generales.VersionSW <> Conf.VersionUpgrade Then

                ' TimerProceso is not started on this branch. ApagarActualizador or
                ' frmActualizador_CerrarVentana starts it when the window goes away.
                EncenderActualizador()
                Mx_Def_Generales.Bandera_IcoActualizador2 = True
                Mx_Def_Generales.VersionValida = True
            Else

                ' RESETEAR EL TIMER
                Me.TimerProceso.Start()
                Mx_Def_Generales.VersionValida = False
            End If

        Catch ex As Exception
            Conf.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
            Conf.EscribirLog(Mx_Def_Generales.DirLog, "Error en el modulo de Upgrade de BioSign", 1)
            Conf.EscribirLog(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)

            Me.TimerProceso.Start()
        End Try

    End Sub

    ''' <summary>
    ''' Closing the window drops always-on-top, hides it, resumes the cycle and cancels the pending
    ''' auto-hide, so ApagarActualizador does not run a second time.
    ''' </summary>
    Private Sub frmActualizador_CerrarVentana() Handles frmActualizador.CerrarVentana
        MxCL_WinAPI.NoSiempreEncima(Me.frmActualizador.Handle.ToInt32)
        Me.frmActualizador.Hide()
        Me.TimerProceso.Start()
        Me.TimerApagadoActualizador.Stop()
    End Sub

    ''' <summary>
    ''' Fires 20 seconds after EncenderActualizador if the user has not closed the window.
    ''' </summary>
    Private Sub TimerApagadoActualizador_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerApagadoActualizador.Elapsed
        ApagarActualizador()
    End Sub

    ''' <summary>
    ''' Same sequence as the close handler. Stopping this timer keeps it from firing again, because
    ''' System.Timers.Timer repeats by default.
    ''' </summary>
    Private Sub ApagarActualizador()
        MxCL_WinAPI.NoSiempreEncima(Me.frmActualizador.Handle.ToInt32)
        Me.frmActualizador.Hide()
        Me.TimerProceso.Start()
        Me.TimerApagadoActualizador.Stop()
    End Sub


    ''' <summary>
    ''' Shows the updater window topmost and arms the 20-second auto-hide.
    ''' </summary>
    Public Sub EncenderActualizador()
        Me.frmActualizador.Visible = True
        MxCL_WinAPI.SiempreEncima(Me.frmActualizador.Handle.ToInt32)
        Me.TimerApagadoActualizador.Start()
    End Sub

    ''' <summary>
    ''' Shows the updater window topmost without arming the auto-hide, so the window stays until its
    ''' CerrarVentana event or an Actualizar request.
    ''' </summary>
    Public Sub EncenderActualizador2()

        Me.frmActualizador.Visible = True
        MxCL_WinAPI.SiempreEncima(Me.frmActualizador.Handle.ToInt32)

    End Sub

    ''' <summary>
    ''' Installs the version named by NEWVERSION. For a version V, it copies
    ''' DirWork\Update\V\SetupBioSign.bio to Update\V\Zip\SetupBioSign.zip, unpacks it, moves
    ''' InstallClienteBioSign.exe up to Update\V, and launches that installer, after which the
    ''' application exits. Any failure is logged and the cycle timer is restarted.
    ''' </summary>
    Public Sub frmActualizador_Actualizar() Handles frmActualizador.Actualizar

        Dim ConfLocal As MxStdBioSign.MxCL_ConfXML = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)

        Dim newVersion As String = ConfLocal.ExtraerValoresXML(Mx_Def_Generales.FileConf, "NEWVERSION")

        Dim DirSetup, DirZipSource, Ejecutable As String
        Ejecutable = ""
        DirZipSource = ""
        DirSetup = ""


        ' Hiding the window also restarts TimerProceso through ApagarActualizador, and the install
        ' branch stops it again at its start.
        ApagarActualizador()

        ' Nothing is installed when NEWVERSION equals the running version. The timer started by
        ' ApagarActualizador then keeps running.
        If Mx_Def_Generales.VersionSW <> newVersion Then
            Try
                TimerProceso.Stop()
                DirSetup = Mx_Def_Generales.DirWork & "\Update\" & newVersion & "\SetupBioSign.bio"
                DirZipSource = Mx_Def_Generales.DirWork & "\Update\" & newVersion & "\Zip\SetupBioSign.zip"
                ' Attributes are reset to Normal first, because File.Delete fails on read-only
                ' files.
                If System.IO.File.Exists(DirZipSource) Then
                    System.IO.File.SetAttributes(DirZipSource, IO.FileAttributes.Normal)
                    System.IO.File.Delete(DirZipSource)
                End If

                ' CreateDirectory builds the Zip folder when absent and does nothing if it already
                ' exists.
                If Not IO.Directory.Exists(DirZipSource) Then
                    IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(DirZipSource))
                Else
                    Limpiar_Carpeta(IO.Path.GetDirectoryName(DirZipSource))
                End If

                ' File.Copy does not overwrite, which is why the old zip was deleted first. A
                ' missing .bio file throws here and ends in the log-and-restart catch.
                System.IO.File.Copy(DirSetup, DirZipSource)

                Ejecutable = Mx_Def_Generales.DirWork & "\Update\" & newVersion & "\InstallClienteBioSign.exe"

                If System.IO.File.Exists(DirZipSource) Then
                    ' After this unpacking, the installer is expected in the Zip folder, because
                    ' the copy below reads it from there.
                    MxFc_Zip.Descomprimir(newVersion, Mx_Def_Generales.DirWork, False, False)
                    System.IO.File.SetAttributes(DirZipSource, IO.FileAttributes.Normal)
                    System.IO.File.Delete(DirZipSource)

                    ' Any installer left from an earlier attempt is removed so the copy below can
                    ' create the file.
                    If System.IO.File.Exists(Ejecutable) Then
                        System.IO.File.SetAttributes(Ejecutable, IO.FileAttributes.Normal)
                        System.IO.File.Delete(Ejecutable)
                    End If

                    ' Copy and delete together move the installer out of the Zip folder into the
                    ' version folder.
                    System.IO.File.Copy(IO.Path.GetDirectoryName(DirZipSource) & "\InstallClienteBioSign.exe", Ejecutable)
                    System.IO.File.SetAttributes(IO.Path.GetDirectoryName(DirZipSource) & "\InstallClienteBioSign.exe", IO.FileAttributes.Normal)
                    System.IO.File.Delete(IO.Path.GetDirectoryName(DirZipSource) & "\InstallClienteBioSign.exe")

                    Ejecucion_BioUp(Ejecutable, IO.Path.GetDirectoryName(DirZipSource), "MxClienteBioSign", newVersion)
                End If

            Catch ex As Exception
                ConfLocal.EscribirLog(Mx_Def_Generales.DirLog, "Error en la instalacion de la version " & newVersion & ": " & ex.Message, 1)
                TimerProceso.Start()
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Deletes the top-level files of a folder, clearing attributes first so read-only files can
    ''' go, and then deletes the folder itself. Directory.Delete is not recursive here, so it throws
    ''' if subfolders remain. A missing folder is a no-op.
    ''' </summary>
    Private Function Limpiar_Carpeta(ByVal DirCarp As String)
        'Proposito: Limpia el contenido de una carpeta.

        Dim ArchivodeLimpiar As String = ""

        If IO.Directory.Exists(DirCarp) Then

            For Each ArchivodeLimpiar In IO.Directory.GetFiles(DirCarp)
                IO.File.SetAttributes(ArchivodeLimpiar, IO.FileAttributes.Normal)
                IO.File.Delete(ArchivodeLimpiar)
            Next ArchivodeLimpiar

            IO.Directory.Delete(DirCarp)
        End If

    End Function

    ''' <summary>
    ''' Starts the installer through the shell and then exits the client. The arguments are the
    ''' source folder, the application name and the version, separated by spaces.
    ''' </summary>
    Private Function Ejecucion_BioUp(ByVal pathSoftInstall As String, ByVal pathDirSource As String, ByVal AppBiosign As String, ByVal AppVersion As String)
        'Proposito funcion que ejecuta la instalación Automatica de la actualización
        Dim ProcessEjecucion As Process

        ProcessEjecucion = New Process
        ProcessEjecucion.StartInfo.FileName = pathSoftInstall
        ProcessEjecucion.StartInfo.UseShellExecute = True
        ' Spaces in the folder are replaced with "*" so the path stays one argument. For example,
        ' "C:\Mx Bio\Update\V\Zip" becomes "C:\Mx*Bio\Update\V\Zip".
        ProcessEjecucion.StartInfo.Arguments = Replace(pathDirSource.Trim, " ", "*") & " " & AppBiosign.Trim & " " & AppVersion.Trim
        ProcessEjecucion.Start()
        ' Close releases this Process object's handle and does not stop the installer.
        ProcessEjecucion.Close()
        ProcessEjecucion = Nothing

        Application.Exit()

    End Function
    ' ID: RQT09009
    Public Sub Sincronizar()

        'Proposito: Suba y baje los datos de las tablas sincronizables
        Dim ConfLocal As MxStdBioSign.MxCL_ConfXML = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
        ' The upload synchronizer is created only after the download phase has finished.
        Dim ClaseSinc As MxSincronizacion.MxCL_Sincronizacion

        ' ID: RQT09009
        ' Implementa: Sincronizacion de Subida Fragmentada
        Dim SinSubidaFragmentada As MxSincronizacion.MxCl_SincronizacionFragmentada

        'Verifica que no se este ejecutando el MiniHilo
        If Not Mx_Def_Generales.FlagMiniSincronizando Then

            Mx_Def_Generales.FlagSincronizando = True

            Dim Coneccion_temp As OleDbConnection
            Dim Coneccion As OleDbConnection


            Try

                Dim confWS As New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)

                Dim instancia_serv As Long = 0

                Dim ws_Fechas As New MxWs_ValidadoresFecha.MxWs_ValidadoresFecha

                ws_Fechas.Timeout = 5000

                ' Repeats the timer handler's instance check, so a direct call to Sincronizar also
                ' shuts down when the registered instance differs. Any error in the check is
                ' ignored and synchronization continues.
                For Each host As String In confWS.HttpColeccion
                    ws_Fechas.Url = Mx_Def_Generales.VarDireccion & host & URLFechas


                    instancia_serv = ws_Fechas.TraerInstanciaPunto(confWS.IDPunto, Mx_Def_Generales.PassCliente)
                    Exit For
                Next


                If Mx_Def_Generales.NumeroInstancia <> instancia_serv Then


                    confWS.EscribirLogs("Se cerrara la aplicacion por no coincidir la instancia " & Mx_Def_Generales.NumeroInstancia & " con la instancia registrada " & instancia_serv, 1)
                    Try
                        ws_Fechas.NotificaCierreInstanciaPunto(confWS.IDPunto, Mx_Def_Generales.PassCliente, Mx_Def_Generales.NumeroInstancia)
                    Catch ex As Exception

                    End Try

                    Application.Exit()

                End If


            Catch ex As Exception

            End Try

            ' ID: RQT09009
            ' Implementa: Sincronizacion de Subida Fragmentada
            SinSubidaFragmentada = New MxSincronizacion.MxCl_SincronizacionFragmentada(Mx_Def_Generales.NumPunto, Mx_Def_Generales.PassCliente)
            ' The download runs first on its own connection, and its failure does not prevent the
            ' upload below.
            Try
                Coneccion_temp = New OleDbConnection
                Coneccion_temp.ConnectionString = Mx_Def_Generales.strCon
                Coneccion_temp.Open()

                '****************** INVOCAMOS SINCRONIZACIÓN DE BAJADA ******************
                SinSubidaFragmentada.SincronizacionBajada(Coneccion_temp, ConfLocal)
                ' Releasing the synchronizer inside the Try means it is not reused by a later
                ' phase.
                SinSubidaFragmentada = Nothing
                '****************** INVOCAMOS SINCRONIZACIÓN DE BAJADA ******************

                Coneccion_temp.Close()
                Coneccion_temp = Nothing

            Catch ex As Exception

                ConfLocal.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
                ConfLocal.EscribirLog(Mx_Def_Generales.DirLog, "Error en la sincronización de bajada.", 1)
                ConfLocal.EscribirLog(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
                Mx_Def_Generales.FlagSincronizando = False
                ClaseSinc = Nothing
                Coneccion_temp.Close()
                Coneccion_temp = Nothing

            End Try
            ' ID: RQT09009

            ClaseSinc = New MxSincronizacion.MxCL_Sincronizacion(Mx_Def_Generales.NumPunto, Mx_Def_Generales.PassCliente)

            ' The upload uses a second, separate connection. On failure FlagSincronizando is
            ' cleared early, but conciliation still runs afterwards.
            Try

                Coneccion = New OleDbConnection
                Coneccion.ConnectionString = Mx_Def_Generales.strCon
                Coneccion.Open()

                '****************** INVOCAMOS SINCRONIZACIÓN DE SUBIDA ******************
                ClaseSinc.SincronizacionSubida(Coneccion, ConfLocal, "")
                ClaseSinc = Nothing
                '****************** INVOCAMOS SINCRONIZACIÓN DE SUBIDA ******************

                Coneccion.Close()
                Coneccion = Nothing

            Catch ex As Exception

                ConfLocal.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
                ConfLocal.EscribirLog(Mx_Def_Generales.DirLog, "Error en la sincronización de subida.", 1)
                ConfLocal.EscribirLog(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
                Mx_Def_Generales.FlagSincronizando = False
                ClaseSinc = Nothing

                Coneccion.Close()
                Coneccion = Nothing
            End Try


            ' Fingerprint conciliation runs after both transfers, so deletions are based on the
            ' server's current list.
            Try
                ConciliaHuellas()
            Catch ex As Exception
                ConfLocal.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
                ConfLocal.EscribirLog(Mx_Def_Generales.DirLog, "Error en la conciliación de huellas.", 1)
                ConfLocal.EscribirLog(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
            End Try

            'Reset Sincro
            Mx_Def_Generales.FlagSincronizando = False

        Else

            ' The skipped run is only logged. It is retried on the next cycle.
            ConfLocal.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
            ConfLocal.EscribirLog(Mx_Def_Generales.DirLog, "No se ejecuto la sincronización debido a que", 1)
            ConfLocal.EscribirLog(Mx_Def_Generales.DirLog, "estaba funcionando el MiniHilo", 1)

        End If

        ConfLocal = Nothing
    End Sub


    ''' <summary>
    ''' Opens a connection with the module connection string and delegates to the overload. Errors
    ''' opening the connection are swallowed here, while the overload logs its own errors.
    ''' </summary>
    Friend Sub LeerHuellasBD()

        Dim cnBase As OleDbConnection

        Try
            cnBase = New OleDbConnection
            cnBase.ConnectionString = strCon
            cnBase.Open()
            LeerHuellasBD(cnBase)
            cnBase.Close()
            cnBase = Nothing

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Loads the fingerprints that are not deleted and were used in the last 30 days into the
    ''' shared Huellas table. For example, a fingerprint last used 29 days ago is loaded and one
    ''' used 31 days ago is not. The comparison is strict, so a use exactly at the cutoff is
    ''' excluded.
    ''' </summary>
    Friend Sub LeerHuellasBD(ByVal cnBase As OleDbConnection)


        Dim adapHuella As OleDbDataAdapter
        Dim dtHuella As DataTable
        Dim dvHuella As DataView
        Dim Instante As Date
        Dim Huella As MxCl_Huella
        Dim ObjConfXML As MxStdBioSign.MxCL_ConfXML
        Dim Parametro As OleDbParameter
        Dim strSql As String
        Try

            dtHuella = New DataTable
            Instante = FechaHoraReal.AddDays(-30)
            System.Diagnostics.Debug.WriteLine(CStr(FechaHoraReal))

            ' Consultamos las huellas por fechas
            strSql = " SELECT mx03_id,MX01_ID,MX03_HUELLA,MX03_IDDEDO " & _
                     "  FROM   MX03_HUELLA  " & _
                     "                             WHERE  FECHAELIMINACION IS NULL AND MX03_FHUSOHUELLA > ?"


            adapHuella = New OleDbDataAdapter(strSql, cnBase)
            adapHuella.MissingSchemaAction = MissingSchemaAction.AddWithKey
            ' OleDb binds ? placeholders by position, so this parameter's name does not matter,
            ' only its order.
            Parametro = New OleDbParameter("MX03_FHUSOHUELLA", OleDbType.Date)
            Parametro.Value = Instante
            adapHuella.SelectCommand.Parameters.Add(Parametro)
            adapHuella.Fill(dtHuella)

            ' Actualizamos las huellas si no estan siendo usadas.
            If Not LeyendoHuellas Then
                Huellas = Nothing
                ' A new table reference is assigned rather than refilling the old one, so code
                ' already holding the previous table is not changed under it.
                Huellas = dtHuella
            End If

            ' Escribimos el estado
            ObjConfXML = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
            ObjConfXML.EscribirLog(Mx_Def_Generales.DirLog, "Se Actualizaron Correctamente " & dtHuella.Rows.Count & " Huellas en Memoria.", 1)
            ObjConfXML = Nothing

            dvHuella = Nothing
            adapHuella = Nothing
            GC.Collect()

        Catch ex As Exception
            Dim Conf As MxStdBioSign.MxCL_ConfXML = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
            Conf.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
            Conf.EscribirLog(Mx_Def_Generales.DirLog, "Problema: No se puede abrir la base de datos para leer las huellas. El software no funcionara correctamente.", 1)
            Conf = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Asks the hosts in order for this point's fingerprint ID list, passing the configured client
    ''' ID, and returns the first successful answer. If every host fails, the result stays Nothing.
    ''' </summary>
    Private Function IdHuellas() As String
        'Propósito: Obtener los Id de todas las huellas de un Punto.


        Dim bandera As Boolean = False
        Dim direccion As String
        Dim objHuellas As MxWs_Huella.MxWs_SincronizaHuella
        Dim MiConf As MxStdBioSign.MxCL_ConfXML = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
        Dim cadena As String

        Dim IdgCliente As Long = MiConf.IDCliente
        Dim UrlWsMxWs_SincronizaHuella As String = "/WebService/MxWs_SincronizaHuella.asmx"
        For Each direccion In MiConf.HttpColeccion
            Try


                objHuellas = New MxWs_Huella.MxWs_SincronizaHuella
                objHuellas.Url = Mx_Def_Generales.VarDireccion & direccion & UrlWsMxWs_SincronizaHuella
                cadena = objHuellas.String_Huellas(Mx_Def_Generales.NumPunto, Mx_Def_Generales.PassCliente, IdgCliente)

                objHuellas.Dispose()
                objHuellas = Nothing

                bandera = True

            Catch ex As Exception
                bandera = False
            End Try

            If bandera Then
                Exit For
            End If
        Next

        Return cadena

    End Function

    ''' <summary>
    ''' Deletes local fingerprints whose IDs are not in the server's comma-separated list. A Nothing
    ''' or empty list compares equal to "" in VB, so a failed request deletes nothing.
    ''' </summary>
    Private Sub ConciliaHuellas()
        Dim sql As String
        sql = IdHuellas()

        If sql <> "" Then
            ' Solo se aceptan identificadores numericos en la lista
            Dim IdsValidos As String = ""
            Dim IdTexto As String
            Dim IdNumero As Long
            ' Any piece that is not a Long aborts the whole conciliation without deleting. For
            ' example, "3,5,x" or a trailing comma in "3,5," exits, while "3,5" deletes every row
            ' except IDs 3 and 5.
            For Each IdTexto In sql.Split(","c)
                If Not Long.TryParse(IdTexto, IdNumero) Then Exit Sub
                If IdsValidos <> "" Then IdsValidos = IdsValidos & ","
                ' The IN list is rebuilt from the parsed numbers, so the SQL receives only digits
                ' and commas.
                IdsValidos = IdsValidos & CStr(IdNumero)
            Next

            Dim cone As New OleDbConnection
            cone.ConnectionString = Mx_Def_Generales.strCon
            cone.Open()

            Dim comando As New OleDbCommand("DELETE FROM MX03_HUELLA " & _
            "WHERE NOT MX03_ID IN (" & IdsValidos & ")", cone)
            comando.ExecuteNonQuery()
            cone.Close()
            comando = Nothing
            cone = Nothing
        End If

    End Sub


    ''' <summary>
    ''' Returns the cycle length in seconds from MX18_P7 of the first configuration row. No rows, a
    ''' null value that cannot convert, or any database error all give 120.
    ''' </summary>
    Public Function SegundosparaSincronizar() As Long

        Dim varSeconds As Long
        'Todo de la sincronixacion
        Try
            Dim miconec As New OleDbConnection
            miconec.ConnectionString = Mx_Def_Generales.strCon
            miconec.Open()

            Dim acceso As OleDbDataAdapter
            Dim Tablaconfiguration As DataTable = New DataTable
            Dim sql As String

            sql = " SELECT MX18_P7 " & _
                  "FROM MX18_CONFIGURACION "
            acceso = New OleDbDataAdapter(sql, miconec)
            acceso.MissingSchemaAction = MissingSchemaAction.AddWithKey
            acceso.Fill(Tablaconfiguration)

            acceso = Nothing
            miconec.Close()

            If Tablaconfiguration.Rows.Count > 0 Then

                varSeconds = Tablaconfiguration.Rows(0)("MX18_P7")

            Else
                varSeconds = 120
            End If
        Catch ex As Exception
            varSeconds = 120
        End Try

        Return varSeconds
    End Function

    ''' <summary>
    ''' Reloads the global Tolerancia through MxCl_Parametro on a short-lived connection, and logs
    ''' the error on failure.
    ''' </summary>
    Public Sub ActualizarTolerancia()
        Try
            Dim Conn As New OleDbConnection(strCon)
            Conn.Open()
            Dim ParametroBioVerify As New MxCl_Parametro(Conn)
            Tolerancia = ParametroBioVerify.LeerTolerancia
            ParametroBioVerify = Nothing
            Conn.Close()
            Conn = Nothing

        Catch ex As Exception
            Dim Conf As MxStdBioSign.MxCL_ConfXML = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
            Conf.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
            Conf.EscribirLog(Mx_Def_Generales.DirLog, "Error al intentar actualizar la tolerancia.", 1)
            Conf.EscribirLog(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
            Conf = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns MX18_P9 from the first configuration row, or 0 when the connection is not open, the
    ''' table is empty or the value is null. It neither opens nor closes the caller's connection,
    ''' and database errors propagate to the caller.
    ''' </summary>
    Public Function CiclosSincronizador(ByRef objConeccion As OleDbConnection) As Long


        Dim adapter As OleDbDataAdapter
        Dim Tablaconfiguration As DataTable
        Dim SqlLocal As String
        Dim ValReturn As Long = 0

        If objConeccion.State = ConnectionState.Open Then

            SqlLocal = " Select MX18_P9 FROM MX18_CONFIGURACION "
            Tablaconfiguration = New DataTable
            adapter = New OleDbDataAdapter(SqlLocal, objConeccion)
            adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            adapter.Fill(Tablaconfiguration)

            adapter.Dispose()
            adapter = Nothing

            If Tablaconfiguration.Rows.Count > 0 Then
                If Not IsDBNull(Tablaconfiguration.Rows(0)("MX18_P9")) Then
                    ValReturn = Tablaconfiguration.Rows(0)("MX18_P9")
                Else
                    ValReturn = 0
                End If
            End If

            Tablaconfiguration.Dispose()
            Tablaconfiguration = Nothing

        End If

        Return ValReturn

    End Function

    ''' <summary>
    ''' Answers the server's remote-log request for this point using BaseDirectory\Log\Log.txt.
    ''' Status 1 uploads the compressed file and then clears the request, status 0 means no request
    ''' and status 2 means the point is invalid. Each of these ends the host loop, and any other
    ''' value moves to the next host.
    ''' </summary>
    Public Sub DescargaLog()

        Dim DirProyecto As String
        Dim Direccion As String

        Dim Eliminar As String = ""
        Dim objControl As MxWs_LogFile.MxWs_LogFile
        Dim MiConf As MxStdBioSign.MxCL_ConfXML

        Dim Valor As Integer
        Dim Host As String
        Dim Archivo As String

        objControl = New MxWs_LogFile.MxWs_LogFile
        DirProyecto = AppDomain.CurrentDomain.BaseDirectory()
        ' The log file path is built once, so every host sees the same file.
        Archivo = DirProyecto & "Log" & System.IO.Path.DirectorySeparatorChar & "Log.txt"
        ' The Try wraps the whole loop, so an exception at one host ends the process instead of
        ' moving on to the next host.
        Try

            MiConf = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)

            For Each Host In MiConf.HttpColeccion

                objControl.Url = Mx_Def_Generales.VarDireccion & Host & URLPagina

                ' When the file is missing, every host logs the same error and nothing is asked of
                ' the server.
                If System.IO.File.Exists(Archivo) Then

                    Valor = objControl.Lectura_EstadoLog2(Mx_Def_Generales.NumPunto, Mx_Def_Generales.PassCliente)
                    If Valor = 0 Then
                        MiConf.EscribirLog(Mx_Def_Generales.DirLog, "------------------------------------------------------", 1)
                        MiConf.EscribirLog(Mx_Def_Generales.DirLog, "El punto " & Mx_Def_Generales.NumPunto & " no solicita LOG", 1)
                        Exit For

                    ElseIf Valor = 2 Then

                        MiConf.EscribirLog(Mx_Def_Generales.DirLog, "------------------------------------------------------", 1)
                        MiConf.EscribirLog(Mx_Def_Generales.DirLog, "El punto " & Mx_Def_Generales.NumPunto & " es invalido para solicitar el log", 1)

                        Exit For

                    ElseIf Valor = 1 Then
                        MiConf.EscribirLog(Mx_Def_Generales.DirLog, "------------------------------------------------------", 1)
                        MiConf.EscribirLog(Mx_Def_Generales.DirLog, "El punto " & Mx_Def_Generales.NumPunto & " solicita LOG", 1)
                        'Comprimir archivo log y escribirlo en la carpeta de publicacion, y actualizar el estado.

                        objControl.Grabacion_ArchivoLog(Mx_Def_Generales.NumPunto, Mx_Def_Generales.PassCliente, MxFc_Zip.ComprimirArchivo(Archivo))
                        ' The request is cleared only after the upload returns, so a failed upload
                        ' leaves it pending for the next cycle.
                        objControl.Escritura_DesactivoLog(Mx_Def_Generales.NumPunto, Mx_Def_Generales.PassCliente)
                        Exit For

                    End If
                Else
                    MiConf.EscribirLog(Mx_Def_Generales.DirLog, "------------------------------------------------------", 1)
                    MiConf.EscribirLog(Mx_Def_Generales.DirLog, "Error en las funcion de manejo de Log Remoto, no existe archivo log.", 1)
                End If

            Next Host
        Catch ex As Exception
            EscribirLogAux(Mx_Def_Generales.DirLog, "------------------------------------------------------", 1)
            EscribirLogAux(Mx_Def_Generales.DirLog, "Error en las funcion de manejo de Log Remoto.", 1)
            EscribirLogAux(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
        End Try
        objControl = Nothing
        MiConf = Nothing


    End Sub

    ''' <summary>
    ''' Asks only the first host whether a remote record deletion is pending, because the loop exits
    ''' after one pass. If one is pending, MxCl_CompactaBase.BorradoRegistros runs and only then is
    ''' the request cleared.
    ''' </summary>
    Public Sub BorraAsignaciondeTurno()

        Dim DirProyecto As String
        Dim Direccion As String

        Dim objControl As MxWs_BorraRegistros.MxWs_BorraRegistros
        Dim MiConf As MxStdBioSign.MxCL_ConfXML

        Dim Host As String
        Dim Archivo As String

        objControl = New MxWs_BorraRegistros.MxWs_BorraRegistros
        Archivo = ""
        DirProyecto = AppDomain.CurrentDomain.BaseDirectory()
        Try

            MiConf = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)

            For Each Host In MiConf.HttpColeccion

                objControl.Url = Mx_Def_Generales.VarDireccion & Host & URLPagina_borra_reg

                If objControl.Lectura_Estado_BorraRegistros(Mx_Def_Generales.NumPunto, Mx_Def_Generales.PassCliente) Then

                    Dim classcompacta As MxCl_CompactaBase = New MxCl_CompactaBase
                    classcompacta.BorradoRegistros()
                    classcompacta = Nothing
                    ' If the deletion throws, this line is skipped and the request stays active on
                    ' the server, so it is retried on the next cycle.
                    objControl.Escritura_Desactivo_BorraRegistros(Mx_Def_Generales.NumPunto, Mx_Def_Generales.PassCliente)
                End If
                Exit For
            Next Host
        Catch ex As Exception
            EscribirLogAux(Mx_Def_Generales.DirLog, "------------------------------------------------------", 1)
            EscribirLogAux(Mx_Def_Generales.DirLog, "Error en las funcion de manejo de Borrado de Registros Remoto.", 1)
            EscribirLogAux(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
        End Try
        MiConf = Nothing


    End Sub

    ''' <summary>
    ''' Delegates the download to MxFc_Update.LiveUpdate with the work folder and configuration
    ''' file. Errors are written to the auxiliary log only.
    ''' </summary>
    Private Sub Download_Version()
        'Proposito: Descargar la ultima versión liberada.

        Dim objUPT As MxUpdateBioSign.MxFc_Update
        objUPT = New MxUpdateBioSign.MxFc_Update(Mx_Def_Generales.NumPunto, Mx_Def_Generales.PassCliente)
        Try

            objUPT.LiveUpdate(Mx_Def_Generales.DirWork, Mx_Def_Generales.FileConf)

        Catch ex As Exception

            ' Logged, not shown: this runs in the periodic processes, which a box would hold.
            EscribirLogAux(Mx_Def_Generales.DirLog, "Error al descargar la actualizacion: " & ex.Message, 1)
        End Try
    End Sub

    ''' <summary>
    ''' Reports the local synchronization and verification dates to the server. The first
    ''' FH_Procesos row gives, in columns 1 to 4, the last upload, last download, last update and
    ''' last verification; null becomes "" before Fecha_Str formats it. The hosts are tried in order
    ''' until one accepts the dates.
    ''' </summary>
    Public Sub FechasdeProceso()

        'Proposito: Consultar las fechas de procesos de sincronizacion y validacion, las cuales deseamos subir al
        'servidor para tener conciencia del estado de los puntos, y forzar su actualización.

        Dim ULTIMAFECHASUBIDA As String = String.Empty
        Dim ULTIMAFECHABAJADA As String = String.Empty
        Dim ULTIMAACTUALIZACION As String = String.Empty
        Dim ULTIMAVERIFICACION As String = String.Empty
        Dim ActualizadoWS As Boolean = False
        Dim dtFechas As DataTable
        Dim fechaHora As String = ""

#Disable Warning BC42016 ' Conversión de tipo 'Date' a tipo 'String'.
        Dim servidorFechas As New MxWs_ValidadoresFecha.MxWs_ValidadoresFecha
        Dim confFechas As MxStdBioSign.MxCL_ConfXML = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
        ' The connection is opened outside any Try, so an error here propagates to step 9 of the
        ' cycle.
        Dim conec As OleDbConnection = New OleDbConnection
        conec.ConnectionString = Mx_Def_Generales.strCon
        conec.Open()

        Dim cliPunto As MxCl_Punto = New MxCl_Punto(conec)
        Dim Direccion As String = ""

#Enable Warning BC42016 ' Conversión de tipo 'Date' a tipo 'String'.

        For Each Direccion In confFechas.HttpColeccion

            Try

                servidorFechas.Url = Mx_Def_Generales.VarDireccion & Direccion & URLFechas
                dtFechas = cliPunto.FH_Procesos

                ' When FH_Procesos returns Nothing, no host is called and the loop runs through
                ' every host without sending anything.
                If Not dtFechas Is Nothing Then
                    ' An empty table throws on Rows(0). The catch then treats this host as failed,
                    ' and the next host repeats the same read.
                    If IsDBNull(dtFechas.Rows(0)(1)) Then
                        ULTIMAFECHASUBIDA = ""
                    Else
                        ULTIMAFECHASUBIDA = dtFechas.Rows(0)(1)
                    End If
                    If IsDBNull(dtFechas.Rows(0)(2)) Then
                        ULTIMAFECHABAJADA = ""
                    Else
                        ULTIMAFECHABAJADA = dtFechas.Rows(0)(2)
                    End If
                    If IsDBNull(dtFechas.Rows(0)(3)) Then
                        ULTIMAACTUALIZACION = ""
                    Else
                        ULTIMAACTUALIZACION = dtFechas.Rows(0)(3)
                    End If
                    If IsDBNull(dtFechas.Rows(0)(4)) Then
                        ULTIMAVERIFICACION = ""
                    Else
                        ULTIMAVERIFICACION = dtFechas.Rows(0)(4)
                    End If

                    servidorFechas.SetFHSubidaBajada(Fecha_Str(ULTIMAFECHASUBIDA), Fecha_Str(ULTIMAFECHABAJADA), Fecha_Str(ULTIMAACTUALIZACION), Fecha_Str(ULTIMAVERIFICACION), Mx_Def_Generales.NumPunto, Mx_Def_Generales.PassCliente)

                    ActualizadoWS = True
                End If
            Catch ex As Exception
                ActualizadoWS = False
            End Try
            If ActualizadoWS Then Exit For
        Next

        servidorFechas = Nothing
        cliPunto = Nothing
        conec.Close()
        conec = Nothing
    End Sub

    ''' <summary>
    ''' Sends the point's current FechaHoraReal, formatted by Fecha_Str, to the first host that
    ''' accepts it.
    ''' </summary>
    Public Sub FechaHorasTablaPunto()

        Dim Direccion As String = ""
        Dim fechaHora As String = ""
        Dim actualizadoWS As Boolean = False
        Dim servidorFechas As New MxWs_ValidadoresFecha.MxWs_ValidadoresFecha
        Dim confFechas As MxStdBioSign.MxCL_ConfXML = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)


        For Each Direccion In confFechas.HttpColeccion

            Try
                servidorFechas.Url = Mx_Def_Generales.VarDireccion & Direccion & URLFechas
                fechaHora = Fecha_Str(FechaHoraReal)
                servidorFechas.ActualizaFechaHorasTablaPunto(1, fechaHora, Mx_Def_Generales.NumPunto, Mx_Def_Generales.PassCliente)

                actualizadoWS = True
            Catch ex As Exception
                actualizadoWS = False
            End Try
            If actualizadoWS Then Exit For
        Next

    End Sub

    ''' <summary>
    ''' Reads the scheduled restart time from the hosts. "0" and "1" stop the search and clear the
    ''' check flag, and "2" clears the stored time and asks the next host. Any other value is parsed
    ''' as the restart time and enables the check. An exception clears both the flag and the stored
    ''' time, and the next host is tried.
    ''' </summary>
    Public Sub LeerFechaHoraReinicio()

        Dim Direccion As String = ""
        Dim actualizadoWS As Boolean = False
        Dim fechaHora As String = ""
        Dim servidorFechaHoraReinicio As New MxWs_ValidadoresFecha.MxWs_ValidadoresFecha
        Dim config As MxStdBioSign.MxCL_ConfXML = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)

        For Each Direccion In config.HttpColeccion

            Try
                servidorFechaHoraReinicio.Url = Mx_Def_Generales.VarDireccion & Direccion & URLFechas
                fechaHora = servidorFechaHoraReinicio.DameFechaHoraReinicio(Mx_Def_Generales.NumPunto, Mx_Def_Generales.PassCliente)

                If fechaHora = "0" Then
                    actualizadoWS = True
                    'No se ha ejecutado el cambio de zona horaria requerido anteriormente así que se vuelve a solicitar
                    Mx_Def_Generales.ValidaFechaHoraReinicio = False
                ElseIf fechaHora = "1" Then
                    actualizadoWS = True
                    'No tiene asignada zona horaria el punto
                    Mx_Def_Generales.ValidaFechaHoraReinicio = False
                ElseIf fechaHora = "2" Then
                    Mx_Def_Generales.FechaHoraReinicio = Nothing
                    actualizadoWS = False
                    'No hay reinicio programado
                    Mx_Def_Generales.ValidaFechaHoraReinicio = False
                Else
                    'Vamos a guardar la fecha y la hora del ultimo reinicio notificado
                    Mx_Def_Generales.FechaHoraReinicio = MxStdBioSign.MxCl_ZonaHoraria.DataSet_FechaHora(MxStdBioSign.MxCl_ZonaHoraria.AjustarValoresFechaHora(fechaHora))
                    actualizadoWS = True
                    'Iniciamos nuevo proceso para verificar que se realice el cambio de zona horaria y se reinicie la aplicación
                    Mx_Def_Generales.ValidaFechaHoraReinicio = True
                End If

                If actualizadoWS Then Exit For
            Catch ex As Exception
                actualizadoWS = False
                Mx_Def_Generales.ValidaFechaHoraReinicio = False
                Mx_Def_Generales.FechaHoraReinicio = Nothing
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Makes one pass over the queued event IDs. An ID whose local event still lacks ID_SERVIDOR
    ''' goes back to the end of the queue, and all others are dropped. For example, [4, 9, 11] where
    ''' only 9 lacks it leaves [9]. The result is True whenever the queue was not empty on entry,
    ''' even if every ID was re-queued.
    ''' </summary>
    Public Function Conciliar_MiniHilo(ByRef Cola_MiniHilo As Queue, ByRef ConexionBD As OleDbConnection) As Boolean

        Dim Id_Reg_Evento As Long
        Dim ValRetorno As Boolean = False

        If Cola_MiniHilo.Count > 0 Then

            ' One pass over the events queued now: those put back wait for the next call.
            For Pasada As Integer = 1 To Cola_MiniHilo.Count
                Id_Reg_Evento = Cola_MiniHilo.Dequeue

                If Not existe_IdServidor(Id_Reg_Evento, ConexionBD) Then Cola_MiniHilo.Enqueue(Id_Reg_Evento)

            Next

            ValRetorno = True

        End If

        'Esta en Cola debido a un problema en la conexión y/o en la actualización
        Return ValRetorno

    End Function

    ''' <summary>
    ''' Returns False only when the event exists locally and its ID_SERVIDOR is null. A missing
    ''' event or any error returns True, so Conciliar_MiniHilo drops that ID from the queue.
    ''' </summary>
    Public Function existe_IdServidor(ByVal Id_Reg_Evento As Long, ByRef ConexionBD As OleDbConnection) As Boolean

        Dim Val_Retorno As Boolean = True
        Dim dtRegEvento As DataTable
        Dim Cl_RegEventos As MxCl_RegEventos

        dtRegEvento = New DataTable

        Try

            Cl_RegEventos = New MxCl_RegEventos(ConexionBD)
            dtRegEvento = Cl_RegEventos.Traer_RegEventos(Id_Reg_Evento)
            Cl_RegEventos = Nothing

            If dtRegEvento.Rows.Count > 0 Then
                'Validamos Campo ID_SERVIDOR
                If IsDBNull(dtRegEvento.Rows(0)("ID_SERVIDOR")) Then
                    Val_Retorno = False
                End If
            End If


            dtRegEvento.Dispose()
            dtRegEvento = Nothing

        Catch ex As Exception

        End Try

        Return Val_Retorno

    End Function

End Class
