Imports MxClienteBioSign
Imports G = MxClienteBioSign.Mx_Def_Generales

''' <summary>
''' Each test drives the display with Leer, whose second argument the assertions match with
''' Today.AddHours of the same number, and then checks the answer and the point's MX13_REG_EVENTO
''' rows.
''' </summary>
Public Class DisplayTests
    Inherits PantallaBase

    <Fact>
    Public Sub Jornada_RegistraEntradaColacionYSalidaConLasHorasDelTurno()
        ' This is a full day: 8.05 h is 8:03, 13.1 is 13:06, 14.05 is 14:03 and 18.2 is 18:12, and
        ' all four punches are kept in one row.
        Abrir()
        Assert.Equal("Entrada registrada", Leer(Id + 1, 8.05))
        Dim Fila As DataRow = Registros().Rows(0)
        ' Punch times come from the clock at the read, hence the five-second margin, while the
        ' shift times 8:00 and 18:00 are exact.
        Assert.Equal(Today.AddHours(8.05), CDate(Fila("MX13_FH1")), TimeSpan.FromSeconds(5))
        Assert.Equal(Today.AddHours(8), CDate(Fila("MX13_FH1_TURNO")))
        Assert.Equal(Today.AddHours(18), CDate(Fila("MX13_FH4_TURNO")))
        Assert.Equal(CLng(Id + 1), CLng(Fila("MX10_ASIGTURNO")))
        Assert.Equal("Salida a colación registrada", Leer(Id + 1, 13.1))
        Assert.Equal("Entrada de colación registrada", Leer(Id + 1, 14.05))
        Assert.Equal("Salida registrada", Leer(Id + 1, 18.2))
        Fila = Registros().Rows(0)
        Assert.Equal(1, Registros().Rows.Count)
        Assert.Equal(Today.AddHours(18.2), CDate(Fila("MX13_FH4")), TimeSpan.FromSeconds(5))
        Assert.Equal(1L, CLng(Fila("MX13_COMPLETO")))
        ' The punch reaches the server in the background, with its ID_SERVIDOR.
        Assert.True(Esperar(Function() Not IsDBNull(Registros().Rows(0)("ID_SERVIDOR")) AndAlso Not IsDBNull(EnServidor("SELECT MX13_FH4 FROM MX13_REG_EVENTO WHERE MX13_ID=?", Registros().Rows(0)("ID_SERVIDOR")).Rows(0)(0))))
    End Sub

    <Fact>
    Public Sub LecturaRepetida_NoRegistraNadaNuevo()
        Abrir()
        Leer(Id + 1, 8.05)
        ' 8.07 h is 1.2 minutes after the first read.
        Assert.Equal("Su marcación ya fue registrada", Leer(Id + 1, 8.07))
        Assert.True(IsDBNull(Registros().Rows(0)("MX13_FH2")))
    End Sub

    <Fact>
    Public Sub SecuenciaRota_OfreceLosBotonesYRegistraElElegido()
        Abrir()
        Leer(Id + 1, 8.05)
        ' At 17:54 with no lunch punches the display asks which step it is, and entry stays
        ' disabled because it is already recorded.
        Leer(Id + 1, 17.9)
        Assert.True(Display.PnlBtn.Visible AndAlso Display.BtnSalida.Enabled AndAlso Display.BtnEntColacion.Enabled AndAlso Display.BtnSalColacion.Enabled)
        Assert.False(Display.btnEntrada.Enabled)
        ' The clicked button decides the column: 17:54 goes to FH4 and FH2 stays empty.
        Display.BtnSalida.PerformClick()
        Assert.Equal("Salida registrada", Display.LblMensaje.Text)
        Dim Fila As DataRow = Registros().Rows(0)
        Assert.Equal(Today.AddHours(17.9), CDate(Fila("MX13_FH4")), TimeSpan.FromSeconds(5))
        Assert.True(IsDBNull(Fila("MX13_FH2")))
    End Sub

    <Fact>
    Public Sub Presencia_RegistraUnaFilaCerrada()
        Empleado(Id + 2, "Carla", Presencia:=1)
        Abrir()
        Assert.Equal("Presencia registrada", Leer(Id + 2, 10))
        Dim Fila As DataRow = EnPunto("SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=?", Id + 2).Rows(0)
        Assert.Equal(1L, CLng(Fila("MX13_PRESENCIA")))
        Assert.Equal(CDate(Fila("MX13_FH1")), CDate(Fila("MX13_FH4")))
    End Sub

    <Fact>
    Public Sub SinAsignacion_NoTieneRegistro()
        Empleado(Id + 3, "Bruno", Presencia:=0)
        Abrir()
        Assert.Equal("No tiene turno asignado. La marcación no fue registrada.", Leer(Id + 3, 10))
        Assert.Equal("Usted no tiene registro", Display.lblTurno.Text)
        Assert.Equal(0, EnPunto("SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=?", Id + 3).Rows.Count)
    End Sub

    <Fact>
    Public Sub DedoDesconocido_NoRegistraYLoDice()
        Abrir()
        ' 77 is the finger EnrolamientoTests enrols as new, so here it matches nobody.
        Assert.Equal("Huella no reconocida, intente nuevamente", Leer(77, 10))
        Assert.Equal(0, EnPunto("SELECT * FROM MX13_REG_EVENTO").Rows.Count)
    End Sub

    <Fact>
    Public Sub Tolerancia_DeLaConfiguracionEsElUmbral()
        Abrir()
        ' Tolerance 101 replaces the 25 that NuevoPunto sets, and the finger accepted in the other
        ' tests is then refused.
        EjecutarEnPunto("INSERT INTO MX18_CONFIGURACION (MX18_ID, MX18_TOLERANCIA) VALUES (1,101)")
        Main.oProcesos.ActualizarTolerancia()
        Assert.Equal(101L, G.Tolerancia)
        Assert.Equal("Huella no reconocida, intente nuevamente", Leer(Id + 1, 8.05))
    End Sub

End Class
