Imports System.IO.Compression
Imports MxClienteBioSign
Imports G = MxClienteBioSign.Mx_Def_Generales

''' <summary>
''' The start-up maintenance and the periodic steps of MxCl_Procesos, as the server asks for them.
''' </summary>
Public Class ProcesosTests
    Implements IDisposable

    Private Id As Integer
    Private Procesos As MxCl_Procesos

    ''' <summary>
    ''' Each test gets its own point, and the shared Main.oProcesos is pointed at this test's
    ''' MxCl_Procesos.
    ''' </summary>
    Public Sub New()
        Id = NuevoId()
        NuevoPunto(Id, Id)
        Procesos = New MxCl_Procesos
        Main.oProcesos = Procesos
    End Sub

    ''' <summary>
    ''' Stops the process timer and disposes the updater form so neither outlives the test. A test
    ''' that replaces Procesos has its newer instance cleaned up here.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Procesos.ApagarTimer()
        Procesos.frmActualizador.Dispose()
    End Sub

    <Fact>
    Public Sub BorradoRemoto_VaciaLasTablasYCompactaLaBase()
        Sembrar("UPDATE PUNTO SET BORRARBD=1 WHERE ID=?", Id)
        ' 300 rows of 2001 bytes each grow the file (New Byte(2000) has indexes 0 to 2000), so
        ' compaction has a measurable amount to shrink.
        For i As Integer = 1 To 300
            EjecutarEnPunto("INSERT INTO MX03_HUELLA (MX03_ID, MX01_ID, MX03_HUELLA) VALUES (?,1,?)", i, New Byte(2000) {})
        Next
        Dim Tamano As Long = New FileInfo(G.FileBD).Length
        Dim Limpieza As New MxWs_BorradoBD.MxWs_LimpiezaBD With {.Url = "https://localhost:" & Puerto & "/webservice/MxWs_LimpiezaBD.asmx"}
        ' As Main does behind the licence gate.
        Assert.True(Limpieza.Flag_BorradoBD(Id, Id))
        Using Conexion As New OleDb.OleDbConnection(G.strCon)
            Conexion.Open()
            Main.Borrar_BaseDatos(Conexion)
        End Using
        Assert.True(Limpieza.Cambiar_BorradoBD(Id, Id, False))
        Call New MxCl_CompactaBase().CompactarBase()
        Assert.Equal(0, EnPunto("SELECT * FROM MX03_HUELLA").Rows.Count)
        Assert.Equal(0, EnPunto("SELECT * FROM MX02_PUNTO").Rows.Count)
        ' After compaction the file must be under a tenth of the size measured before the
        ' deletion. The .BAK copy must keep exactly that earlier size.
        Assert.True(New FileInfo(G.FileBD).Length < Tamano / 10)
        Assert.Equal(Tamano, New FileInfo(G.FileBD & ".BAK").Length)
        Assert.False(Limpieza.Flag_BorradoBD(Id, Id))
    End Sub

    <Fact>
    Public Sub CompactacionFallida_DejaLaBaseComoEstaba()
        ' Text that is not a database, so compaction fails and the file must come back unchanged.
        File.WriteAllText(G.FileBD, "dañada")
        Call New MxCl_CompactaBase().CompactarBase()
        Assert.Equal("dañada", File.ReadAllText(G.FileBD))
    End Sub

    <Fact>
    Public Sub BorradoDeRegistros_EliminaLosAntiguosYApagaLaOrden()
        Sembrar("UPDATE PUNTO SET BORRAREGISTROS=1 WHERE ID=?", Id)
        ' Of two assignments, 15 and 5 days old, only the 5-day-old one must stay.
        EjecutarEnPunto("INSERT INTO MX10_ASIGNACIONTURNO (MX10_ID, MX10_FH1) VALUES (1,?)", Now.AddDays(-15))
        EjecutarEnPunto("INSERT INTO MX10_ASIGNACIONTURNO (MX10_ID, MX10_FH1) VALUES (2,?)", Now.AddDays(-5))
        ' Of the two 25-day-old punches, the uploaded one (with ID_SERVIDOR) goes and the one not
        ' yet uploaded stays. The 5-day-old punch also stays, leaving ids 2 and 3.
        EjecutarEnPunto("INSERT INTO MX13_REG_EVENTO (MX13_ID, ID_SERVIDOR, MX13_FH1) VALUES (1,7,?)", Now.AddDays(-25))
        EjecutarEnPunto("INSERT INTO MX13_REG_EVENTO (MX13_ID, MX13_FH1) VALUES (2,?)", Now.AddDays(-25))
        EjecutarEnPunto("INSERT INTO MX13_REG_EVENTO (MX13_ID, ID_SERVIDOR, MX13_FH1) VALUES (3,8,?)", Now.AddDays(-5))
        Procesos.BorraAsignaciondeTurno()
        Assert.Equal({2L}, EnPunto("SELECT MX10_ID FROM MX10_ASIGNACIONTURNO").Rows.Cast(Of DataRow)().Select(Function(f) CLng(f(0))).ToArray())
        Assert.Equal({2L, 3L}, EnPunto("SELECT MX13_ID FROM MX13_REG_EVENTO ORDER BY MX13_ID").Rows.Cast(Of DataRow)().Select(Function(f) CLng(f(0))).ToArray())
        Assert.Equal(0L, CLng(EnServidor("SELECT BORRAREGISTROS FROM PUNTO WHERE ID=?", Id).Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub PedidoDeLog_SubeElLogComprimidoYApagaLaOrden()
        Sembrar("UPDATE PUNTO SET PEDIRLOG=1 WHERE ID=?", Id)
        ' The line carries the test's Id, so finding it in the uploaded log cannot come from
        ' another test's writing.
        Dim Linea As String = "Linea de prueba " & Id
        Call New MxStdBioSign.MxCL_ConfXML(G.FileConf).EscribirLogs(Linea, 1)
        Procesos.DescargaLog()
        Dim Punto As DataRow = EnServidor("SELECT LOG, PEDIRLOG FROM PUNTO WHERE ID=?", Id).Rows(0)
        Using Paquete As New ZipArchive(New MemoryStream(CType(Punto("LOG"), Byte())))
            Using Lector As New StreamReader(Paquete.GetEntry("Log.txt").Open())
                Assert.Contains(Linea, Lector.ReadToEnd())
            End Using
        End Using
        Assert.Equal(0L, CLng(Punto("PEDIRLOG")))
    End Sub

    <Fact>
    Public Sub OtraInstancia_CierraElCliente()
        ' The server's instance 999 differs from the local 123. Sincronizar must then close the
        ' updater form and record 123 on the server as the closed instance.
        Sembrar("UPDATE PUNTO SET INSTANCIA=999 WHERE ID=?", Id)
        G.NumeroInstancia = 123
        Procesos.Sincronizar()
        ' Application.Exit closes every open form of the client. It also leaves a quit that would
        ' end the next test's first modal window at once: it is taken here.
        System.Windows.Forms.Application.DoEvents()
        Assert.True(Procesos.frmActualizador.IsDisposed)
        Assert.Equal(123L, CLng(EnServidor("SELECT INSTANCIA_CERRADA FROM PUNTO WHERE ID=?", Id).Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub VersionPublicada_SeGuardaYOfreceLaActualizacion()
        ' The package holds the installer (the stand-in program).
        Dim Paquete As New MemoryStream
        ' The third argument leaves Paquete open, so its bytes can be read after the archive is
        ' disposed and has written out its contents.
        Using Zip As New ZipArchive(Paquete, ZipArchiveMode.Create, True)
            Using Destino As Stream = Zip.CreateEntry("InstallClienteBioSign.exe").Open()
                Destino.Write(File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MxReparador.exe")), 0, CInt(New FileInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MxReparador.exe")).Length))
            End Using
        End Using
        Dim Version As String = "99.0." & Id
        Sembrar("INSERT INTO VERSION (VERSION, PAQUETE) VALUES (?,?)", Version, Paquete.ToArray())
        ' The server's instance is made equal to the local one so the timer's sync does not close
        ' the client, as it does in OtraInstancia_CierraElCliente.
        Sembrar("UPDATE PUNTO SET INSTANCIA=? WHERE ID=?", Id, Id)
        G.NumeroInstancia = Id
        EjecutarEnPunto("INSERT INTO MX18_CONFIGURACION (MX18_ID, MX18_P7) VALUES (1,1)")
        ' A fresh MxCl_Procesos is built after the seeding and its timer is started. The field now
        ' points at it, so Dispose cleans up this instance.
        Procesos = New MxCl_Procesos
        Procesos.EncenderTimer()
        Assert.True(Esperar(Function() Procesos.frmActualizador.Visible, 30))
        ' The package must land unchanged as SetupBioSign.bio under Update and the version's
        ' folder, and the version must be recorded in the configuration.
        Assert.Equal(Paquete.ToArray(), File.ReadAllBytes(Path.Combine(G.DirWork, "Update", Version, "SetupBioSign.bio")))
        Assert.Equal(Version, New MxStdBioSign.MxCL_ConfXML(G.FileConf).VersionUpgrade)
        ' Running the update must log that the installer ran, and the log must name the client
        ' with the new version.
        Procesos.frmActualizador_Actualizar()
        Assert.True(Esperar(Function() File.ReadAllText(Path.Combine(G.DirLog, "Log.txt")).Contains("Instalador ejecutado"), 30))
        Assert.Contains("MxClienteBioSign " & Version, File.ReadAllText(Path.Combine(G.DirLog, "Log.txt")))
    End Sub

    ''' <summary>
    ''' Reads the non-public TimerProceso property by reflection so the tests can check that it is
    ''' still enabled.
    ''' </summary>
    Private Function TimerProceso() As System.Timers.Timer
        Return CType(GetType(MxCl_Procesos).GetProperty("TimerProceso", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Procesos), System.Timers.Timer)
    End Function

    <Fact>
    Public Sub ActualizacionQueNoSeDescarga_SeRegistraSinDetenerLosProcesos()
        ' A published version whose package the server cannot give.
        Dim Version As String = "99.9." & Id
        ' No PAQUETE is given, so the download fails. The row is deleted in Finally so later tests
        ' do not find this version published.
        Sembrar("INSERT INTO VERSION (VERSION) VALUES (?)", Version)
        Try
            ' Actualizador is private and is invoked by reflection. Responder answers with OK any
            ' message box the call shows, so it can return.
            ConPasos(Function() GetType(MxCl_Procesos).GetMethod("Actualizador", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Procesos, Nothing), Responder())
        Finally
            Sembrar("DELETE FROM VERSION WHERE VERSION=?", Version)
        End Try
        Assert.Contains("Error al descargar la actualizacion", File.ReadAllText(Path.Combine(G.DirLog, "Log.txt")))
        Assert.True(TimerProceso().Enabled)
    End Sub

    <Fact>
    Public Sub ControlDeHora_RelanzamientoFallido_ReanudaLosTimers()
        ' THoraControl_Elapsed is a private shared handler of Mx_Def_Generales. It is fetched by
        ' reflection and invoked with a null sender and null arguments.
        Dim Control As Reflection.MethodInfo = GetType(MxCl_Procesos).Assembly.GetType("MxClienteBioSign.Mx_Def_Generales").GetMethod("THoraControl_Elapsed", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        G.ValidaFechaHoraReinicio = False
        G.FlagForzarUp = False
        Try
            ' A jump of the clock; RunAppBioSign.exe is not in the point's folder.
            G.FhMaqAnt = Now.AddMinutes(-10)
            Control.Invoke(Nothing, {Nothing, Nothing})
            ' Even though the relaunch cannot happen, both the control timer and the process timer
            ' must end up enabled.
            Assert.True(G.THoraControl.Enabled AndAlso TimerProceso().Enabled)
            ' A forced repair, with no running client to start MxReparador beside.
            G.FlagForzarBD = True
            Control.Invoke(Nothing, {Nothing, Nothing})
            Assert.True(G.THoraControl.Enabled AndAlso TimerProceso().Enabled)
        Finally
            ' THoraControl is shared, so it is stopped here whether or not the asserts passed.
            G.THoraControl.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ConciliarMiniHilo_DevuelveALaColaLoQueNoTieneIdServidor()
        EjecutarEnPunto("INSERT INTO MX13_REG_EVENTO (MX13_ID, ID_SERVIDOR, MX13_FH1) VALUES (1,7,?)", Now)
        EjecutarEnPunto("INSERT INTO MX13_REG_EVENTO (MX13_ID, MX13_FH1) VALUES (2,?)", Now)
        ' A non-generic Queue holding the Long ids 1 and 2. Of these, only row 2 has no
        ' ID_SERVIDOR.
        Dim Cola As New Queue({1L, 2L})
        Using Conexion As New OleDb.OleDbConnection(G.strCon)
            Conexion.Open()
            ' Run on a worker thread with a 10-second limit, so a hang fails the test instead of
            ' blocking it.
            Assert.True(Threading.Tasks.Task.Run(Function() Procesos.Conciliar_MiniHilo(Cola, Conexion)).Wait(10000))
        End Using
        Assert.Equal({2L}, Cola.ToArray().Cast(Of Long)().ToArray())
    End Sub

    <Fact>
    Public Sub ReinicioProgramado_QuedaFijado()
        Dim Hora As Date = Now.AddHours(2)
        Sembrar("UPDATE PUNTO SET FECHAREINICIO=? WHERE ID=?", Hora, Id)
        ' The restart time is read from the server's FECHAREINICIO. It must be kept to within a
        ' second, and the flag must be set.
        Procesos.LeerFechaHoraReinicio()
        Assert.True(G.ValidaFechaHoraReinicio)
        Assert.Equal(Hora, G.FechaHoraReinicio, TimeSpan.FromSeconds(1))
    End Sub

End Class
