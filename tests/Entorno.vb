Imports System.Reflection
Imports G = MxClienteBioSign.Mx_Def_Generales

''' <summary>
''' What the tests run against: the central-server stand-in (one process for the whole run, its
''' store written by the tests) and a point, that is a folder with the configuration and the local
''' database made from the shipped schema and Main's own schema steps, with the globals Main sets
''' behind the licence gate.
''' </summary>
Public Module Entorno

    Public Const Puerto As Integer = 18443
    Private Servidor As Process
    Private Almacen As String
    Private Siguiente As Integer = 100

    ''' <summary>
    ''' Ids for one test, so that the tests do not meet in the server's store.
    ''' </summary>
    Public Function NuevoId() As Integer
        Siguiente += 100
        Return Siguiente + (Process.GetCurrentProcess().Id Mod 10000) * 10000
    End Function

    Private ReadOnly Property Carpeta As String
        Get
            Return AppDomain.CurrentDomain.BaseDirectory
        End Get
    End Property

    Public Sub IniciarServidor()
        If Servidor IsNot Nothing Then Exit Sub
        Process.Start(New ProcessStartInfo("bash", "certificado.sh " & Puerto & " " & (Puerto + 1)) With {.WorkingDirectory = Carpeta, .UseShellExecute = False}).WaitForExit()
        Almacen = Path.Combine(Path.GetTempPath(), "servidor-" & Guid.NewGuid().ToString("N") & ".db")
        Servidor = Process.Start(New ProcessStartInfo("mono", "Servidor.exe " & Almacen & " - " & Puerto & " " & (Puerto + 1)) With {.WorkingDirectory = Carpeta, .UseShellExecute = False, .RedirectStandardOutput = True})
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() Servidor.Kill()
        ' It says so once it listens; it ends at once when a port is taken.
        Assert.StartsWith("Servidor escuchando", Servidor.StandardOutput.ReadLine())
    End Sub

    ''' <summary>
    ''' Writes into the server's store.
    ''' </summary>
    Public Sub Sembrar(ByVal Sql As String, ByVal ParamArray Valores As Object())
        IniciarServidor()
        Ejecutar("Data Source=" & Almacen, Sql, Valores)
    End Sub

    Public Function EnServidor(ByVal Sql As String, ByVal ParamArray Valores As Object()) As DataTable
        Return Consultar("Data Source=" & Almacen, Sql, Valores)
    End Function

    Public Function EnPunto(ByVal Sql As String, ByVal ParamArray Valores As Object()) As DataTable
        Return Consultar(G.strCon, Sql, Valores)
    End Function

    Friend Function Consultar(ByVal Cadena As String, ByVal Sql As String, ByVal ParamArray Valores As Object()) As DataTable
        Using Conexion As New OleDb.OleDbConnection(Cadena)
            Return MxClienteBioSign.MxMd_BD.Consultar(Conexion, Sql, Valores)
        End Using
    End Function

    Public Sub EjecutarEnPunto(ByVal Sql As String, ByVal ParamArray Valores As Object())
        Ejecutar(G.strCon, Sql, Valores)
    End Sub

    Friend Sub Ejecutar(ByVal Cadena As String, ByVal Sql As String, ByVal ParamArray Valores As Object())
        Using Conexion As New OleDb.OleDbConnection(Cadena)
            Conexion.Open()
            MxClienteBioSign.MxMd_BD.Ejecutar(Conexion, Sql, Valores)
        End Using
    End Sub

    ''' <summary>
    ''' A registered point of a client, known to the server, with its folder as Main leaves it
    ''' behind the licence gate: Servidores are the HTTP1..HTTP4 entries.
    ''' </summary>
    Public Sub NuevoPunto(ByVal IdPunto As Long, ByVal IdCliente As Long, Optional ByVal Servidores As String() = Nothing)
        If Servidores Is Nothing Then
            IniciarServidor()
            Sembrar("INSERT OR REPLACE INTO PUNTO (ID, IDCLIENTE, IDSUCURSAL) VALUES (?,?,1)", IdPunto, IdCliente)
            Servidores = {"localhost:" & Puerto, "localhost:" & (Puerto + 1), "localhost:" & Puerto, "localhost:" & (Puerto + 1)}
        End If
        Dim App As String = Path.Combine(Path.GetTempPath(), "punto-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(App, "Config"))
        File.WriteAllText(Path.Combine(App, "Config", "ConfXML.xml"), "<?xml version=""1.0"" encoding=""utf-8""?><DATASET><PROTOCOLO /><HTTP1>" & Servidores(0) & "</HTTP1><HTTP2>" & Servidores(1) & "</HTTP2><HTTP3>" & Servidores(2) & "</HTTP3><HTTP4>" & Servidores(3) & "</HTTP4>" &
                          "<IDCLIENTE>" & IdCliente & "</IDCLIENTE><IDPUNTO>" & IdPunto & "</IDPUNTO><NEWVERSION>" & G.VersionSW & "</NEWVERSION><IMPRESORA /><SOLOVERIFICA>0</SOLOVERIFICA><SHOWDIALOGSYNC>0</SHOWDIALOGSYNC></DATASET>")
        G.DirWork = App
        G.FileConf = Path.Combine(App, "Config", "ConfXML.xml")
        G.FileConfBck = Path.Combine(App, "CfgBck.mx")
        G.FileConfBck2 = Path.Combine(App, "BD", "campfix.mx")
        G.FileBD = Path.Combine(App, "BD", "ZendaLor_Cliente.mdb")
        G.DirLog = Path.Combine(App, "Log")
        G.strCon = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & G.FileBD & ";Jet OLEDB:Database Password=" & G.PassBD & ";"
        Jet.Esquema.EjecutarScripts(G.FileBD, Path.Combine(Carpeta, "BD", "ZendaLor_Cliente.sql"))
        For Each Paso As String In {"Crea_CamposenTurno", "Crea_Campos_HRDISC_Asigturno", "Crea_Campo_HRDISC_RegEvento", "Crea_MarcacionPresencia", "Alter_Columna_CodEmpleado", "Corregir_NombreTurnos",
                                    "CreaTabla_MX22_JUSTIFICACION", "Corregir_MarcacionClave", "Corregir_TablaPersonaCampoUsoHuella", "Corregir_TablaHuellasCampoUsoHuella", "Crea_FlagSincronizacionHuella"}
            PasoDeMain(Paso)
        Next
        G.IdCliente = IdCliente
        G.NumPunto = CStr(IdPunto)
        G.PassCliente = New PrilaVia.VerificadorPunto().GenKey(IdPunto, "")
        G.FechaHoraServer = True
        G.objSinUnico = New MxClienteBioSign.MxCl_MiniSincronizador
        G.Huellas = Nothing
        G.Tolerancia = 25
        G.FlagMarcaRut = False
        G.FlagSincronizando = False
        Reloj(Now)
    End Sub

    ''' <summary>
    ''' Runs one of Main's private steps, as Main runs it.
    ''' </summary>
    Public Function PasoDeMain(ByVal Nombre As String, ByVal ParamArray Argumentos As Object()) As Object
        Return GetType(MxClienteBioSign.MxCl_Procesos).Assembly.GetType("MxClienteBioSign.Main").GetMethod(Nombre, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Static).Invoke(Nothing, Argumentos)
    End Function

    ''' <summary>
    ''' Sets the program's clock (FechaHoraReal) to Fecha from now on.
    ''' </summary>
    Public Sub Reloj(ByVal Fecha As Date)
        G.FechaHoraInicioApp = Fecha
        G.TiempoMsSysOp = Environment.TickCount
    End Sub

    ''' <summary>
    ''' Lets the UI thread work until the condition holds (True) or the seconds run out (False).
    ''' </summary>
    Public Function Esperar(ByVal Condicion As Func(Of Boolean), Optional ByVal Segundos As Integer = 15) As Boolean
        Dim Limite As Date = Now.AddSeconds(Segundos)
        While Now < Limite
            System.Windows.Forms.Application.DoEvents()
            If Condicion() Then Return True
            Threading.Thread.Sleep(50)
        End While
        Return Condicion()
    End Function

End Module
