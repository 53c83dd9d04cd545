Imports MxClienteBioSign
Imports G = MxClienteBioSign.Mx_Def_Generales
Imports Boton = System.Windows.Forms.DialogResult

''' <summary>
''' Enrolment from the display's menu: a supervisor's login, the employee's RUT and his fingers.
''' </summary>
Public Class EnrolamientoTests
    Inherits PantallaBase

    ''' <summary>
    ''' This is the new finger: it is captured three times during enrolment and then read at the
    ''' display.
    ''' </summary>
    Private Const DedoNuevo As Integer = 77

    ''' <summary>
    ''' Two server users are seeded with password clave: profile 1 (Id + 11, let in) and profile 2
    ''' (Id + 12, refused for lacking privileges). Employee Id + 1 gets a RUT for the search, and
    ''' Mensajes is emptied so each test sees only its own messages.
    ''' </summary>
    Public Sub New()
        Sembrar("INSERT INTO USUARIO (RUT, CLAVE, PERFIL, IDSUCURSAL, IDCLIENTE) VALUES (?,'clave',1,1,?)", Rut(Id + 11), Id)
        Sembrar("INSERT INTO USUARIO (RUT, CLAVE, PERFIL, IDSUCURSAL, IDCLIENTE) VALUES (?,'clave',2,1,?)", Rut(Id + 12), Id)
        Sembrar("UPDATE MX01_PERSONAL SET MX01_RUT=? WHERE MX01_ID=?", Rut(Id + 1), Id + 1)
        Mensajes.Clear()
    End Sub

    Private Function Ingresar(ByVal Usuario As Long, ByVal Clave As String) As Func(Of Boolean)
        Return EnVentana(Of MxFr_Login)(Sub(v)
                                             v.txtRut.Text = Rut(Usuario)
                                             v.txtPassword.Text = Clave
                                             v.btnAceptar.PerformClick()
                                         End Sub)
    End Function

    Private Function Buscar(ByVal Persona As Long) As Func(Of Boolean)
        Return EnVentana(Of MxFr_BusquedaRut)(Sub(v)
                                                   v.txtrutCompleto.Text = Rut(Persona)
                                                   v.BtnSiguiente.PerformClick()
                                               End Sub)
    End Function

    ''' <summary>
    ''' Clicks a finger on the picture of the hands (the right thumb at 320,120, already enrolled;
    ''' the right index at 288,30), then the button.
    ''' </summary>
    Private Function Dedo(ByVal X As Integer, ByVal Y As Integer, ByVal Boton As Func(Of MxFr_Enrolamiento, System.Windows.Forms.Button)) As Func(Of Boolean)
        Return EnVentana(Of MxFr_Enrolamiento)(Sub(v)
                                                    ' pbManos_MouseDown is not public, so a left click
                                                    ' at X,Y is delivered by reflection to select the
                                                    ' finger before the button is pressed.
                                                    v.GetType().GetMethod("pbManos_MouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(v, {v.pbManos, New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, X, Y, 0)})
                                                    Boton(v).PerformClick()
                                                End Sub)
    End Function

    ''' <summary>
    ''' The menu click is passed ahead of the given steps, which follow in their order.
    ''' </summary>
    Private Sub Enrolar(ByVal ParamArray Pasos As Func(Of Boolean)())
        ConPasos(Function()
                     Display.mnuEnrolamiento.PerformClick()
                     Return True
                 End Function, Pasos)
    End Sub

    <Fact>
    Public Sub Ingreso_RechazaClaveErradaYPerfilSinPrivilegios()
        Abrir()
        ' A wrong password comes first, then a profile without privileges, each message answered
        ' with Responder, then cancel; the assertion fixes both messages in that order.
        Enrolar(Ingresar(Id + 11, "otra"), Responder(), Ingresar(Id + 12, "clave"), Responder(), Pulsar(Of MxFr_Login)(Function(v) v.btnCancelar))
        Assert.Equal({"Usuario no valido!!!", "Usted no posee privilegios."}, Mensajes.ToArray())
    End Sub

    <Fact>
    Public Sub Busqueda_InformaRutDesconocido()
        Abrir()
        Enrolar(Ingresar(Id + 11, "clave"), Buscar(Id + 99), Responder(), Pulsar(Of MxFr_BusquedaRut)(Function(v) v.btnCancelar))
        Assert.Equal({"Usuario no se encuentra registrado"}, Mensajes.ToArray())
    End Sub

    <Fact>
    Public Sub Enrolar_GuardaLaHuellaYLuegoIdentificaAlEmpleado()
        Abrir()
        ' The steps pick the index finger at 288,30 (MX03_IDDEDO 2), take three samples, then
        ' accept, save and answer No. The server must keep the first sample's template, and the
        ' new finger must then be identified at the display.
        Enrolar(Ingresar(Id + 11, "clave"), Buscar(Id + 1), Dedo(288, 30, Function(v) v.btnCapturar), Soltar(DedoNuevo, 1), Soltar(DedoNuevo, 2), Soltar(DedoNuevo, 3),
                Pulsar(Of PrilaVia.frmCaptura)(Function(v) v.btnAceptar), Pulsar(Of MxFr_Enrolamiento)(Function(v) v.btnGrabar), Responder(Boton.No))
        Dim Huella As DataRow = EnServidor("SELECT * FROM MX03_HUELLA WHERE MX01_ID=? AND MX03_IDDEDO=2", Id + 1).Rows(0)
        Assert.Equal(PlantillaDe(Sensor, DedoNuevo, 1).tpt, CType(Huella("MX03_HUELLA"), Byte()))
        Assert.Equal("Entrada registrada", Leer(DedoNuevo, 8.05))
        Assert.Equal(1, Registros().Rows.Count)
    End Sub

    <Fact>
    Public Sub Eliminar_ElDedoBorradoYaNoIdentifica()
        Abrir()
        ' Deleting the already enrolled thumb marks server row MX03_ID Id + 1 with
        ' FECHAELIMINACION rather than removing it, and the display then refuses that finger.
        Enrolar(Ingresar(Id + 11, "clave"), Buscar(Id + 1), Dedo(320, 120, Function(v) v.btnEliminar), Pulsar(Of MxFr_Enrolamiento)(Function(v) v.btnGrabar), Responder(Boton.No))
        Assert.False(IsDBNull(EnServidor("SELECT FECHAELIMINACION FROM MX03_HUELLA WHERE MX03_ID=?", Id + 1).Rows(0)(0)))
        Assert.Equal("Huella no reconocida, intente nuevamente", Leer(Id + 1, 8.05))
    End Sub

End Class
