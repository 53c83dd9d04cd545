Imports MxClienteBioSign
Imports G = MxClienteBioSign.Mx_Def_Generales

''' <summary>
''' The entries of the display's tray menu.
''' </summary>
Public Class MenuTests
    Inherits PantallaBase

    ''' <summary>
    ''' Posts the key dialog's fill-in and Aceptar to its message loop. The RUT (Id + 1)-1 and the
    ''' key 1234 belong to Ana, the employee PantallaBase seeds with key punching allowed.
    ''' </summary>
    Private Function Clave(ByVal Texto As String) As Func(Of Boolean)
        Return EnVentana(Of MxFr_MarcacionClave)(Sub(v)
                                                      v.txtRut.Text = (Id + 1) & "-1"
                                                      v.txtClave.Text = Texto
                                                      v.btnAceptar.PerformClick()
                                                  End Sub)
    End Function

    <Fact>
    Public Sub MarcacionConClave_RegistraSoloConLaClaveCorrecta()
        Abrir()
        Reloj(Today.AddHours(8.05))
        ' The menu click opens the key dialog modally, so the listed steps act on it from the
        ' timer while this call waits.
        ConPasos(Function()
                     Display.mnuMarcacionClave.PerformClick()
                     Return True
                 End Function, Clave("9999"), EnVentana(Of MxFr_MarcacionClave)(Sub(v) If v.lblError.Text <> "" Then v.btnCancelar.PerformClick()))
        ' The wrong key 9999 must leave no punch. The second step presses Cancelar only if an
        ' error text is shown, which lets the modal call return.
        Assert.Equal(0, Registros().Rows.Count)
        ' With key 1234 the punch is stored at 8.05 hours of today, which is 08:03. It is checked
        ' within five seconds.
        ConPasos(Function()
                     Display.mnuMarcacionClave.PerformClick()
                     Return True
                 End Function, Clave("1234"))
        Assert.Equal("Entrada registrada", Display.LblMensaje.Text)
        Assert.Equal(Today.AddHours(8.05), CDate(Registros().Rows(0)("MX13_FH1")), TimeSpan.FromSeconds(5))
        Assert.False(G.FlagMarcaRut)
    End Sub

    <Fact>
    Public Sub MarcacionesDiarias_MuestraLasMarcacionesDeHoy()
        Abrir()
        Leer(Id + 1, 8.05)
        ' A punch at 08:00 yesterday, which the daily list must leave out, so exactly one row
        ' remains.
        EjecutarEnPunto("INSERT INTO MX13_REG_EVENTO (MX01_ID, MX13_FH1) VALUES (?,?)", Id + 1, Today.AddDays(-1).AddHours(8))
        Display.mnuMarcacionesDia.PerformClick()
        Dim Lista As DataTable = CType(G.frm_Marcaciones.dgvMarcaciones.DataSource, DataTable)
        Assert.Equal(1, Lista.Rows.Count)
        Assert.Equal("Ana", Lista.Rows(0)("Nombre"))
        Assert.Equal("Diurno", Lista.Rows(0)("Turno"))
        ' 8.05 hours shows as 08:03. The name and the shift come from the employee and the Diurno
        ' shift seeded by PantallaBase.
        Assert.Equal("08:03", Lista.Rows(0)("Entrada"))
        Assert.True(Display.bMarcaActiva)
    End Sub

    <Fact>
    Public Sub Tickets_LaImpresoraElegidaImprimeLaMarcacion()
        Dim Puertos As String = Path.Combine(Path.GetTempPath(), "puertos-" & Id)
        Directory.CreateDirectory(Puertos)
        ' Set before the display opens. The ticket sent to printer com1 is then read back as the
        ' file com1 in this folder.
        Environment.SetEnvironmentVariable("BIOSIGN_PUERTOS", Puertos)
        Abrir()
        ConPasos(Function()
                     Display.mnuSelecImpresora.PerformClick()
                     Return True
                 End Function, EnVentana(Of MxFr_Tickets)(Sub(v)
                                                              v.cboImpresora.SelectedItem = "com1"
                                                              v.btnAceptar.PerformClick()
                                                          End Sub))
        ' Choosing com1 and pressing Aceptar must store it as IMPRESORA in the configuration file.
        Assert.Equal("com1", New MxStdBioSign.MxCL_ConfXML(G.FileConf).ExtraerValoresXML(G.FileConf, "IMPRESORA"))
        Leer(Id + 1, 8.05)
        Dim Ticket As String = File.ReadAllText(Path.Combine(Puertos, "com1"))
        Assert.Contains("ENTRADA", Ticket)
        Assert.Contains("Ana", Ticket)
    End Sub

End Class
