Imports MxClienteBioSign
Imports G = MxClienteBioSign.Mx_Def_Generales

''' <summary>
''' The start (Main) up to the licence gate. Main takes its folder from the program's path, so it
''' runs as the program, from a copy of the build, started as the README starts it; the
''' registration form is typed in with xdotool.
''' </summary>
Public Class InicioTests
    Implements IDisposable

    ''' <summary>
    ''' Cliente is the process Iniciar starts first, and App is the folder it runs in.
    ''' </summary>
    Private Cliente As Process
    Private App As String

    ''' <summary>
    ''' The program in a folder of its own, with this configuration (and backups, when given).
    ''' </summary>
    Private Sub Iniciar(ByVal Configuracion As String, Optional ByVal Respaldo As String = Nothing)
        IniciarServidor()
        App = Path.Combine(Path.GetTempPath(), "cliente-" & Guid.NewGuid().ToString("N"))
        ' The whole build output is copied, keeping relative paths; the leading separator is
        ' trimmed because Path.Combine would otherwise treat the rest as rooted and drop App.
        For Each Archivo As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*", SearchOption.AllDirectories)
            Dim Destino As String = Path.Combine(App, Archivo.Substring(AppDomain.CurrentDomain.BaseDirectory.Length).TrimStart(Path.DirectorySeparatorChar))
            Directory.CreateDirectory(Path.GetDirectoryName(Destino))
            File.Copy(Archivo, Destino)
        Next
        ' The given configuration overwrites the copied one; the backup file is written only when
        ' Respaldo is given.
        File.WriteAllText(Path.Combine(App, "Config", "ConfXML.xml"), Configuracion)
        If Respaldo IsNot Nothing Then File.WriteAllText(Path.Combine(App, "CfgBck.mx"), Respaldo)
        ' The running runtime's executable is copied in under the name that Dispose later looks
        ' processes up by.
        File.Copy(Process.GetCurrentProcess().MainModule.FileName, Path.Combine(App, "MxClienteBioSign"))
        Cliente = Arrancar()
    End Sub

    ''' <summary>
    ''' Through the runtime copied under the program's name beside it, as iniciar.sh runs it.
    ''' </summary>
    Private Function Arrancar() As Process
        Return Process.Start(New ProcessStartInfo(Path.Combine(App, "MxClienteBioSign"), "MxClienteBioSign.exe") With {.WorkingDirectory = App, .UseShellExecute = False})
    End Function

    Private Function Configuracion(ByVal Punto As String, ByVal Cliente As String) As String
        ' Unlike NuevoPunto, all four server entries use the same port; empty Punto and Cliente
        ' are what the registration test passes to reach its form.
        Return "<?xml version=""1.0"" encoding=""utf-8""?><DATASET><HTTP1>localhost:" & Puerto & "</HTTP1><HTTP2>localhost:" & Puerto & "</HTTP2><HTTP3>localhost:" & Puerto & "</HTTP3><HTTP4>localhost:" & Puerto &
               "</HTTP4><IDCLIENTE>" & Cliente & "</IDCLIENTE><IDPUNTO>" & Punto & "</IDPUNTO><NEWVERSION /><IMPRESORA /><SOLOVERIFICA>0</SOLOVERIFICA><SHOWDIALOGSYNC>0</SHOWDIALOGSYNC></DATASET>"
    End Function

    Private Function Log() As String
        Dim Archivo As String = Path.Combine(App, "Log", "Log.txt")
        ' The text is empty until the program writes its log, so the polls can run before the file
        ' exists.
        Return If(File.Exists(Archivo), File.ReadAllText(Archivo), "")
    End Function

    Private Function Xdotool(ByVal Argumentos As String) As String
        Dim Orden As Process = Process.Start(New ProcessStartInfo("xdotool", Argumentos) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Output is read to the end before waiting, so a full pipe cannot block xdotool; Trim
        ' turns a bare newline into "" for the callers' emptiness checks.
        Dim Salida As String = Orden.StandardOutput.ReadToEnd()
        Orden.WaitForExit()
        Return Salida.Trim()
    End Function

    Private Sub IniciarHastaLaLicencia()
        Dim Id As Integer = NuevoId()
        ' The same id serves as point and client, and the licence window is given up to 60 seconds
        ' to appear.
        Sembrar("INSERT INTO PUNTO (ID, IDCLIENTE, IDSUCURSAL) VALUES (?,?,1)", Id, Id)
        Iniciar(Configuracion(CStr(Id), CStr(Id)))
        Assert.True(Esperar(AddressOf EnLicencia, 60))
    End Sub

    Private Function EnLicencia() As Boolean
        ' xdotool prints the ids of matching windows, so any output means the window is open.
        Return Xdotool("search --name ""Descarga de licencia lector""") <> ""
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Every process of that name is ended, including second copies.
        For Each Otro As Process In Process.GetProcessesByName("MxClienteBioSign")
            Otro.Kill()
        Next
        ' The next test waits for its own client's message.
        Esperar(Function() Not EnLicencia())
    End Sub

    <Fact>
    Public Sub ConfiguracionDanada_SeRestauraDesdeElRespaldo()
        Dim Id As Integer = NuevoId()
        Sembrar("INSERT INTO PUNTO (ID, IDCLIENTE, IDSUCURSAL) VALUES (?,?,1)", Id, Id)
        ' The configuration is cut-off XML while the backup is whole, and the restored file must
        ' carry the point's id.
        Iniciar("<DATASET><HTTP1>", Configuracion(CStr(Id), CStr(Id)))
        Assert.True(Esperar(Function() Log().Contains("Se inicio la Aplicación"), 60))
        Assert.Contains("Inicio restauracion de archivo de configuracion.", Log())
        Assert.Equal(CStr(Id), New MxStdBioSign.MxCL_ConfXML(Path.Combine(App, "Config", "ConfXML.xml")).ExtraerValoresXML(Path.Combine(App, "Config", "ConfXML.xml"), "IDPUNTO"))
    End Sub

    <Fact>
    Public Sub SegundaCopia_TerminaYLoRegistra()
        IniciarHastaLaLicencia()
        ' The second launch in the same folder must end on its own within 60 seconds and log why,
        ' while the first keeps running.
        Assert.True(Arrancar().WaitForExit(60000))
        Assert.Contains("Se detecto que la aplicacion se ha intentado iniciar por mas de una vez", Log())
        Assert.False(Cliente.HasExited)
    End Sub

    <Fact>
    Public Sub Reparacion_ReconstruyeLaBaseEnLaCarpetaDelCliente()
        IniciarHastaLaLicencia()
        Dim Base As String = Path.Combine(App, "BD", "ZendaLor_Cliente.mdb")
        ' A fresh base is built from the copied schema at the program's database path and given
        ' one MX01_PERSONAL row.
        Jet.Esquema.EjecutarScripts(Base, Path.Combine(App, "BD", "ZendaLor_Cliente.sql"))
        Ejecutar("Data Source=" & Base, "INSERT INTO MX01_PERSONAL (MX01_ID) VALUES (1)")
        ' As the forced repair launches it; the new file is whole once the schema's last row is in.
        Assert.True(G.Lanzar_AppReparadorBD("MxReparador", "MxClienteBioSign", "SILENCIO"))
        ' The base counts as rebuilt once the personal row is gone and MX02_PUNTO has its row; the
        ' old file is kept with a .REP suffix and still holds the seeded row.
        Assert.True(Esperar(Function() Filas(Base, "MX01_PERSONAL") = 0 AndAlso Filas(Base, "MX02_PUNTO") = 1, 30))
        Assert.Equal(1, Filas(Base & ".REP", "MX01_PERSONAL"))
    End Sub

    Private Function Filas(ByVal Archivo As String, ByVal Tabla As String) As Integer
        Try
            ' Any failure, such as a missing or half-written file, counts as -1, which matches no
            ' expected count, so the poll goes on.
            Return Consultar("Data Source=" & Archivo, "SELECT * FROM " & Tabla).Rows.Count
        Catch
            Return -1
        End Try
    End Function

    <Fact>
    Public Sub SinRespaldoUtil_ElInicioSeDetiene()
        ' Both files are unusable: the configuration is cut off and the backup has no IDPUNTO or
        ' IDCLIENTE.
        Iniciar("<DATASET><HTTP1>", "<DATASET><HTTP1>x</HTTP1></DATASET>")
        Assert.True(Esperar(Function() Log().Contains("Archivos de backup dañados."), 60))
        Assert.DoesNotContain("Se inicio la Aplicación", Log())
    End Sub

    <Fact>
    Public Sub Registro_PuntoConocidoGuardaConfiguracionYRespaldos()
        Dim Id As Integer = NuevoId()
        ' Client Id + 5 differs from the point, so the saved IDCLIENTE can only come from the
        ' server's PUNTO row.
        Sembrar("INSERT INTO PUNTO (ID, IDCLIENTE, IDSUCURSAL) VALUES (?,?,1)", Id, Id + 5)
        Iniciar(Configuracion("", ""))
        Dim Ventana As String = ""
        Assert.True(Esperar(Function()
                                Ventana = Xdotool("search --name ""Ingrese los Datos""")
                                Return Ventana <> ""
                            End Function, 60))
        ' The form gets one second to settle before focus, and only the first window id found is
        ' used.
        Threading.Thread.Sleep(1000)
        Xdotool("windowfocus --sync " & Ventana.Split(CChar(vbLf))(0))
        Xdotool("type " & Id)
        Xdotool("key Tab space")
        Dim Conf As String = Path.Combine(App, "Config", "ConfXML.xml")
        ' campfix.mx is waited for first, so the other files are checked only once it holds the
        ' id.
        Assert.True(Esperar(Function() File.ReadAllText(Path.Combine(App, "BD", "campfix.mx")).Contains("<IDPUNTO>" & Id & "</IDPUNTO>"), 60))
        Assert.Contains("<IDCLIENTE>" & (Id + 5) & "</IDCLIENTE>", File.ReadAllText(Conf))
        Assert.Contains("<IDPUNTO>" & Id & "</IDPUNTO>", File.ReadAllText(Conf))
        Assert.Contains("<IDPUNTO>" & Id & "</IDPUNTO>", File.ReadAllText(Path.Combine(App, "CfgBck.mx")))
    End Sub

    <Fact>
    Public Sub Registro_PuntoDesconocidoMuestraElErrorYNoEscribe()
        Dim Id As Integer = NuevoId()
        NuevoPunto(Id, Id)
        Dim Antes As String = File.ReadAllText(G.FileConf)
        ' Point Id + 99 was never seeded in the server's PUNTO table, so the registration fails
        ' and neither the configuration nor the backup may change.
        G.IdCliente = 0
        Dim Registro As New MxFr_IngresoPunto
        Registro.Show()
        Assert.True(Esperar(Function() Registro.PanelDatos.Visible))
        Registro.TextBoxPunto.Text = CStr(Id + 99)
        Registro.btnAceptar.PerformClick()
        Assert.True(Registro.LabelError.Visible)
        Assert.Equal(Antes, File.ReadAllText(G.FileConf))
        Assert.False(File.Exists(G.FileConfBck))
        ' The form ends the program when it closes: its reader is stopped and it is left hidden.
        Registro.Controls.OfType(Of AxGrFingerXLib.AxGrFingerXCtrl)().First().CapFinalize()
        Registro.Hide()
    End Sub

    <Fact>
    Public Sub PuntoEsValido_SoloConPuntoYClienteNumericos()
        Dim Id As Integer = NuevoId()
        NuevoPunto(Id, Id)
        Assert.True(G.PuntoEsValido())
        For Each Malo As String In {"", "abc"}
            ' The point id must be numeric: empty and "abc" fail even with client 3.
            File.WriteAllText(G.FileConf, Configuracion(Malo, "3"))
            Assert.False(G.PuntoEsValido())
        Next
    End Sub

    <Fact>
    Public Sub GrabaValor_GuardaEnElElementoQueYaExiste()
        Dim Id As Integer = NuevoId()
        NuevoPunto(Id, Id)
        File.WriteAllText(G.FileConf, "<DATASET><IDPUNTO>7</IDPUNTO><SOLOVERIFICA /></DATASET>")
        G.graba_Valor(G.FileConf, "IDPUNTO")
        G.graba_Valor(G.FileConf, "SOLOVERIFICA")
        Dim Documento As New Xml.XmlDocument
        Documento.Load(G.FileConf)
        ' Exactly two children with texts 7 and 0 means both values were written into the elements
        ' already there and none was appended.
        Assert.Equal({"7", "0"}, Documento.DocumentElement.ChildNodes.Cast(Of Xml.XmlNode)().Select(Function(n) n.InnerText).ToArray())
    End Sub

    <Fact>
    Public Sub Licencia_ElServidorLaRechazaConSuMensaje()
        Dim Id As Integer = NuevoId()
        NuevoPunto(Id, Id)
        Dim Mensaje As String = ""
        ' The server has no licence for this reader, so the call fails with the server's message
        ' and writes no licence agreement file.
        Assert.False(G.DescargarLicenciaLector(Id, Mensaje))
        Assert.Equal("ERROR - No se encontro un archivo de licencia para este lector.", Mensaje)
        Assert.False(File.Exists(Path.Combine(G.DirWork, "GrFingerLicenseAgreement.txt")))
    End Sub

End Class
