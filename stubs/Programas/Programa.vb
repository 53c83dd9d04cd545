' Stand-in for the product's other programs that the client launches (they are not rebuilt); the
' role is the name it runs under:
'   MxReparador.exe [SILENCIO|SECUENCIA]  rebuilds the local database (BD\ZendaLor_Cliente.mdb)
'       from the shipped schema, keeping the old file as .REP. SECUENCIA comes from the running
'       client's menu: the client is closed first and started again after, so that its start adds
'       its own columns to the new database before its first sync fills it.
'   RunAppBioSign.exe -Run  starts the client (MxClienteBioSign.exe beside it) again once the
'       running one has exited.
'   InstallClienteBioSign.exe <folder> <program> <version>  records in the client's Log.txt that
'       it ran; it runs alone from Update\<version>\, two folders below the client.
Imports System.Reflection

Module Programa

    Sub Main(ByVal Argumentos As String())
        Dim Carpeta As String = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location)
        Select Case Path.GetFileNameWithoutExtension(Assembly.GetEntryAssembly().Location).ToUpper()
            Case "MXREPARADOR"
                Dim Secuencia As Boolean = Argumentos.Contains("SECUENCIA")
                If Secuencia Then
                    For Each Cliente As Process In Clientes()
                        Cliente.Kill()
                        Cliente.WaitForExit()
                    Next
                End If
                Reparar(Carpeta)
                If Secuencia Then IniciarCliente(Carpeta)
            Case "RUNAPPBIOSIGN"
                Dim Limite As Date = Now.AddSeconds(30)
                While Clientes().Length > 0 AndAlso Now < Limite
                    Threading.Thread.Sleep(500)
                End While
                IniciarCliente(Carpeta)
            Case "INSTALLCLIENTEBIOSIGN"
                Dim Log As String = Path.Combine(Carpeta, "..", "..", "Log")
                Directory.CreateDirectory(Log)
                File.AppendAllText(Path.Combine(Log, "Log.txt"), Now.ToString & ": Instalador ejecutado: " & String.Join(" ", Argumentos) & Environment.NewLine)
        End Select
    End Sub

    ''' <summary>
    ''' The running clients. Started by the client, this program runs under the client's runtime
    ''' and others see it under the client's name, so it leaves itself out.
    ''' </summary>
    Private Function Clientes() As Process()
        Return Process.GetProcessesByName("MxClienteBioSign").Where(Function(Otro) Otro.Id <> Process.GetCurrentProcess().Id).ToArray()
    End Function

    Private Sub IniciarCliente(ByVal Carpeta As String)
        Process.Start(New ProcessStartInfo(Path.Combine(Carpeta, "MxClienteBioSign.exe")) With {.WorkingDirectory = Carpeta, .UseShellExecute = False})
    End Sub

    Private Sub Reparar(ByVal Carpeta As String)
        Dim Base As String = Path.Combine(Carpeta, "BD", "ZendaLor_Cliente.mdb")
        If File.Exists(Base) Then
            File.Copy(Base, Base & ".REP", True)
            File.Delete(Base)
        End If
        Jet.Esquema.EjecutarScripts(Base, Path.Combine(Carpeta, "BD", "ZendaLor_Cliente.sql"))
    End Sub

End Module
