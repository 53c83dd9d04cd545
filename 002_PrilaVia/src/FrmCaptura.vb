Imports Rutinas_Comunes.Utilidades_Generales
Imports MxStdBioSign.Biometria
Imports System.ComponentModel

''' <summary>
''' Modal dialog. The caller reads CapturaOk and HuellasCapturadas after ShowDialog returns, so both
''' stay readable after the form closes.
''' </summary>
Friend Class frmCaptura
    Inherits System.Windows.Forms.Form
    Private WithEvents oCaptura As Capturadora
    Private WithEvents oReconocimiento As Reconocimiento

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Counts the accepted samples and supplies their keys 1, 2, 3…, so the SortedList keeps
    ''' capture order and the latest sample sits at key lCantCapturada.
    ''' </summary>
    Dim lCantCapturada As Long
    Public HuellasCapturadas As New SortedList
    Public CantidadMuestras As Long = 3
    Public CapturaOk As Boolean
    Public AxGrFinger As AxGrFingerXLib.AxGrFingerXCtrl

#Region " Codigo Inicial "

    Private Sub frmCaptura_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblStatusSensor.Text = ""
        lblStatusGeneral.Text = ""
        lCantCapturada = 0
        btnAceptar.Image = imgLsCaptura.Images.Item(0)
        btnCancelar.Image = imgLsCaptura.Images.Item(2)
        btnAceptar.Enabled = False
        ' AxGrFinger must be assigned before the form loads. Both helpers share that one sensor
        ' control.
        oCaptura = New Capturadora(AxGrFinger)
        oReconocimiento = New Reconocimiento(AxGrFinger)
        ' The helpers are created before capture starts, so their event handlers exist when the
        ' first reading arrives.
        oCaptura.InicializaCaptura()
        oCaptura.CreaSetImagenes = True
    End Sub

#End Region

#Region " Procedimiento de Captura - Comparación "
    Private Sub oCaptura_Lectura() Handles oCaptura.Lectura
        'Procedimiento que se ejecuta una vez que la huella ha sido capturada
        Dim oHuella As HuellaDigital = oCaptura.HuellaDigital
        Dim nScore As Integer
        Dim nRet As Integer

        ' The first sample has nothing to compare against, so it is kept as is. Each later reading
        ' is compared only with the most recently accepted sample, not with all of them.
        If HuellasCapturadas.Count = 0 Then
            'Si es la primera muestra sólo la guardo
            pbPrimera.Image = oHuella.Imagen
            pbPrimera.Update()
            pbSegunda.Image = oHuella.ImagenPlantilla
            pbSegunda.Update()
            'Incremento el indicador de la cantidad de huellas capturadas
            lCantCapturada += 1

            'Agrego el Template capturado a la lista de los capturados
            HuellasCapturadas.Add(lCantCapturada, oHuella)
            ' An nRet of 1 marks the reading as accepted, so the prompt below asks for the next
            ' sample rather than a retry.
            nRet = 1
        Else
            'Si existe una muestra realizo el proceso de comparación
            nRet = oReconocimiento.ComparaTemplates(oHuella.Template, CType(HuellasCapturadas.Item(lCantCapturada), HuellaDigital).Template, nScore)

            'Si las huellas son iguales las guardo, sino se descarta la capturada
            If nRet = 1 Then
                'Si la huella es igual a la capturada la guardo
                pbPrimera.Image = oHuella.Imagen
                pbPrimera.Update()
                pbSegunda.Image = oHuella.ImagenPlantilla
                pbSegunda.Update()
                'Incremento el indicador de la cantidad de huellas capturadas
                lCantCapturada += 1

                'Agrego el Template capturado a la lista de los capturados
                HuellasCapturadas.Add(lCantCapturada, oHuella)
            End If
        End If

        'comparo si ya tengo el numero de muestras requerido
        If HuellasCapturadas.Count >= CantidadMuestras Then
            ' The count grows by at most one per reading, so this runs once, when the count
            ' reaches CantidadMuestras.
            lblStatusGeneral.Text = "Captura de huella dactilar correcta"
            lblStatusGeneral.ForeColor = System.Drawing.Color.Black
            'Finalizo el proceso de Captura
            CapturaOk = True
            btnAceptar.Enabled = True
            btnAceptar.Image = System.Drawing.Image.FromFile(IO.Path.Combine(Application.StartupPath, "..", "img", "Botones", "Btn_Aceptar.png"))
            btnAceptar.Select()
            ' Capture stops here, so no later reading can add more than CantidadMuestras samples.
            oCaptura.FinalizaCaptura()
        Else
            'envío un mensaje que me indica que debo capturar una nueva huella
            If nRet <> 1 Then
                ' nRet is other than 1 when the comparison rejected the reading or failed. The
                ' sample number shown stays the same.
                lblStatusGeneral.Text = "Coloque nuevamente su dedo en el sensor para capturar la muestra número " & CStr(HuellasCapturadas.Count + 1) & " de la huella dactilar, ya que esta última lectura no es valida."
                lblStatusGeneral.ForeColor = System.Drawing.Color.Red
            Else
                lblStatusGeneral.Text = "Coloque su dedo en el sensor para capturar la muestra número " & CStr(HuellasCapturadas.Count + 1) & " de la huella dactilar."
                lblStatusGeneral.ForeColor = System.Drawing.Color.Black
            End If

        End If
    End Sub

#End Region

#Region " Actividades a mostrar en Log "

    Private Sub oCaptura_ActividadLog(ByVal Mensaje As String) Handles oCaptura.ActividadLog
    End Sub

    Private Sub oCaptura_SensorActidado(ByVal Estado As Boolean) Handles oCaptura.SensorActidado
        If Estado = True Then
            lblStatusSensor.Text = "Sensor Activado"
            ' The prompt is based on the samples already kept, so reconnecting the sensor
            ' continues the count instead of restarting it.
            lblStatusGeneral.Text = "Coloque su dedo en el sensor para capturar la muestra número " & CStr(HuellasCapturadas.Count + 1) & " de la huella dactilar."
            lblStatusGeneral.ForeColor = System.Drawing.Color.Black
        Else
            lblStatusSensor.Text = "Sensor Desactivado, por favor conectelo al computador."
            lblStatusGeneral.Text = ""
        End If
        lblStatusSensor.Update()

    End Sub

    Private Sub frmCaptura_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' This runs on every close, including after a successful capture, when FinalizaCaptura has
        ' already been called once.
        oCaptura.FinalizaCaptura()
        oCaptura = Nothing
        oReconocimiento = Nothing
    End Sub

#End Region

#Region " Accion de menus "

    Private Sub btnCancelar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnCancelar.MouseMove
        btnCancelar.Image = imgLsCaptura.Images.Item(3)
    End Sub

    Private Sub btnCancelar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.MouseLeave
        btnCancelar.Image = imgLsCaptura.Images.Item(2)
    End Sub

    Private Sub btnAceptar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnAceptar.MouseMove
        btnAceptar.Image = imgLsCaptura.Images.Item(1)
    End Sub

    Private Sub btnAceptar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.MouseLeave
        btnAceptar.Image = imgLsCaptura.Images.Item(0)
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' This clears any earlier success, so the caller receives Nothing.
        CapturaOk = False
        Me.Close()
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Me.Close()
    End Sub

#End Region

End Class
