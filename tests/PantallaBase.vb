Imports MxClienteBioSign
Imports MxStdBioSign
Imports G = MxClienteBioSign.Mx_Def_Generales

''' <summary>
''' The clock display as Main opens it, behind the licence gate, with the stand-in reader: an
''' employee of the server (fingerprint, shift of today from 08:00 to 18:00 with lunch from 13:00
''' to 14:00) downloaded to the point.
''' </summary>
Public MustInherit Class PantallaBase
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
        ' The punches' immediate upload ends before the next test points the globals elsewhere.
        Esperar(Function() Not G.FlagMiniSincronizando AndAlso EnPunto("SELECT MX13_ID FROM MX13_REG_EVENTO WHERE ID_SERVIDOR IS NULL").Rows.Count = 0, 5)
    End Sub

End Class
