Imports MxClienteBioSign
Imports MxStdBioSign
Imports G = MxClienteBioSign.Mx_Def_Generales

''' <summary>
''' The clock display as Main opens it, behind the licence gate, with the stand-in reader: an
''' employee of the server (fingerprint, shift of today from 08:00 to 18:00 with lunch from 13:00
''' to 14:00) downloaded to the point.
''' </summary>
Public Class DisplayTests
    Implements IDisposable

    Protected Id As Integer
    Protected Sensor As AxGrFingerXLib.AxGrFingerXCtrl
    Protected Display As MxFr_Display3
    Protected Const Dedo As Integer = 31

    Public Sub New()
        Id = NuevoId()
        NuevoPunto(Id, Id)
        Empleado(Id + 1, "Ana", Presencia:=0)
        Sembrar("INSERT INTO MX04_TURNO (MX04_ID, MX00_IDCLIENTE, MX04_NOMBRE, FECHAACTUALIZACION) VALUES (?,?,'Diurno',?)", Id + 1, Id, Now)
        Sembrar("INSERT INTO MX10_ASIGNACIONTURNO (MX10_ID, MX00_IDCLIENTE, MX01_ID, MX04_ID, MX10_FH1, MX10_FH2, MX10_FH3, MX10_FH4, FECHAACTUALIZACION) VALUES (?,?,?,?,?,?,?,?,?)",
                Id + 1, Id, Id + 1, Id + 1, Today.AddHours(8), Today.AddHours(13), Today.AddHours(14), Today.AddHours(18), Now)
        Main.oProcesos = New MxCl_Procesos
        Sensor = NuevoLector()
    End Sub

    ''' <summary>
    ''' An employee of the server with the fingerprint of the finger Id (seed of the images).
    ''' </summary>
    Protected Sub Empleado(ByVal IdPersona As Integer, ByVal Nombre As String, ByVal Presencia As Integer)
        Sembrar("INSERT INTO MX01_PERSONAL (MX01_ID, MX00_IDCLIENTE, MX05_IDEMPRESA, MX07_IDSUCURSAL, MX01_RUT, MX01_NOMBRE, MX01_CLAVE, MX01_MARCACIONCLAVE, MX01_PRESENCIA, FECHAACTUALIZACION) VALUES (?,?,1,1,?,?,'1234',1,?,?)",
                IdPersona, Id, CStr(IdPersona) & "-1", Nombre, Presencia, Now)
        Sembrar("INSERT INTO MX03_HUELLA (MX03_ID, MX01_ID, MX00_IDCLIENTE, MX03_IDDEDO, MX03_HUELLA, FECHAACTUALIZACION) VALUES (?,?,?,1,?,?)", IdPersona, IdPersona, Id, PlantillaDe(New AxGrFingerXLib.AxGrFingerXCtrl, IdPersona, 1).tpt, Now)
    End Sub

    ''' <summary>
    ''' The point takes the server's data, then the display opens.
    ''' </summary>
    Protected Sub Abrir()
        Main.oProcesos.Sincronizar()
        Display = New MxFr_Display3
        Display.Show()
        Assert.True(Esperar(Function() Not Display.ni_Error.Visible AndAlso Directory.Exists(AxGrFingerXLib.AxGrFingerXCtrl.CarpetaLector)))
    End Sub

    ''' <summary>
    ''' Puts the finger on the reader at the hour (of today) and waits for the display's message.
    ''' </summary>
    Protected Function Leer(ByVal Finger As Integer, ByVal Hora As Double) As String
        Reloj(Today.AddHours(Hora))
        Display.LblMensaje.Text = ""
        Display.PnlBtn.Visible = False
        PonerDedo(Finger, CInt(Hora * 10))
        Assert.True(Esperar(Function() Display.LblMensaje.Text <> "" OrElse Display.PnlBtn.Visible))
        Return Display.LblMensaje.Text
    End Function

    Protected Function Registros() As DataTable
        Return EnPunto("SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=? ORDER BY MX13_ID", Id + 1)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Display IsNot Nothing Then
            Display.mnuSalir.PerformClick()
        End If
    End Sub

    <Fact>
    Public Sub Jornada_RegistraEntradaColacionYSalidaConLasHorasDelTurno()
        Abrir()
        Assert.Equal("Entrada registrada", Leer(Id + 1, 8.05))
        Dim Fila As DataRow = Registros().Rows(0)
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
        Assert.Equal("Su marcación ya fue registrada", Leer(Id + 1, 8.07))
        Assert.True(IsDBNull(Registros().Rows(0)("MX13_FH2")))
    End Sub

    <Fact>
    Public Sub SecuenciaRota_OfreceLosBotonesYRegistraElElegido()
        Abrir()
        Leer(Id + 1, 8.05)
        Leer(Id + 1, 17.9)
        Assert.True(Display.PnlBtn.Visible AndAlso Display.BtnSalida.Enabled AndAlso Display.BtnEntColacion.Enabled AndAlso Display.BtnSalColacion.Enabled)
        Assert.False(Display.btnEntrada.Enabled)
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
        Assert.Equal("Huella no reconocida, intente nuevamente", Leer(77, 10))
        Assert.Equal(0, EnPunto("SELECT * FROM MX13_REG_EVENTO").Rows.Count)
    End Sub

End Class
