''' <summary>
''' Lets an operator pick a finger on a hand picture, capture fingerprint samples for the loaded
''' person, mark a finger's prints for deletion, and send the changes to a central web service.
''' Every handler works on the list oPersona.Huellas, which CargarPersona fills, so idPersona must
''' be set before the form loads. Capture adds entries with IdHuella 0, deletion stamps Eliminacion
''' on entries, and Grabar reads both fields to decide what to send. DedoSeleccionado, set by
''' clicking pbManos, links the click to the capture and delete buttons. The form closes on Grabar
''' only after every send has succeeded.
''' </summary>
Public Class MxFr_Enrolamiento
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Fingerprint reader control passed to the capture routine in btnCapturar_Click.
    ''' </summary>
    Public Gr As AxGrFingerXLib.AxGrFingerXCtrl
    ''' <summary>
    ''' 0 means no finger; 1 to 5 are the right hand from thumb to little finger and 6 to 10 the
    ''' left, set in pbManos_MouseDown.
    ''' </summary>
    Private DedoSeleccionado As Long
    Private oPersona As MxCL_Personal
    ''' <summary>
    ''' Set by the caller before the form loads; it is also stamped as IdPersonal on every captured
    ''' print.
    ''' </summary>
    Public idPersona As Long
    ''' <summary>
    ''' Any value set before showing the form is replaced in the Load handler.
    ''' </summary>
    Public IDCliente As Long
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

    Private Sub MxFr_Enrolamiento_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' CLng raises an exception if the configured IDCLIENTE value is not numeric, which stops
        ' the Load handler.
        IDCliente = CLng(ExtraerValoresXML(FileConf, "IDCLIENTE"))
        ' For a Long, Nothing compares as 0, so the person is loaded only when idPersona is
        ' nonzero.
        If idPersona <> Nothing Then CargarPersona(idPersona)
    End Sub
    ''' <summary>
    ''' Rebuilds oPersona from the configuration file, which replaces the print list the other
    ''' handlers use, and shows the person's name, Rut and employee code.
    ''' </summary>
    Public Sub CargarPersona(ByVal IDPERSONA As Long)
        oPersona = New MxCL_Personal(IDPERSONA, FileConf)
        lblNombre.Text = oPersona.Nombre & " " & oPersona.APaterno & " " & oPersona.AMaterno
        LblRut.Text = oPersona.Rut
        lblCodigo.Text = oPersona.CodEmpleado
    End Sub

    ''' <summary>
    ''' Capture turns the returned samples into unsaved list entries for the selected finger, then
    ''' puts Eliminar in Capturar's place so the same finger can't be captured twice without a
    ''' delete first.
    ''' </summary>
    Private Sub btnCapturar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCapturar.Click
        Dim Plantilla As PrilaVia.Definiciones_Generales.HuellaDigital
        Dim Huellas As PrilaVia.Definiciones_Generales.HuellaDigital()
        ' Each capture adds three entries with the same IdDedo, one per sample.
        Dim NroMuestras As Long = 3
        Dim Huella As MxCl_Huella
        Huellas = PrilaVia.Captura.CapturaHuellas(NroMuestras, Me, Gr)
        ' A Nothing result leaves the list and the buttons unchanged.
        If Huellas Is Nothing Then Exit Sub
        For Each Plantilla In Huellas
            Huella = New MxCl_Huella
            ' The finger number comes from the last click on pbManos.
            Huella.IdDedo = DedoSeleccionado
            Huella.IdPersonal = idPersona
            ' IdHuella 0 is what btnGrabar reads as not yet stored on the server.
            Huella.IdHuella = 0
            Huella.IdCRC32 = Plantilla.Template.CRC32
            Huella.IdCliente = IDCliente
            Huella.Huella = Plantilla.Template.tpt
            Huella.Resolucion = Plantilla.Resolucion
            oPersona.Huellas.Add(Huella)
        Next
        Me.btnEliminar.Visible = True
        ' Eliminar takes Capturar's screen position so the two buttons swap in one spot.
        Me.btnEliminar.Left = Me.btnCapturar.Left : btnEliminar.Top = Me.btnCapturar.Top
        Me.btnCapturar.Visible = False
    End Sub

    ''' <summary>
    ''' Entries are marked rather than removed, which affects every entry for the finger, saved or
    ''' not. A marked unsaved entry is never uploaded, a marked saved entry is sent as a state
    ''' change, and ExisteHuella ignores both.
    ''' </summary>
    Private Sub btnEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminar.Click
        Dim Huella As MxCl_Huella
        For Each Huella In oPersona.Huellas
            ' Only whether Eliminacion is empty matters in this form; the timestamp text itself is
            ' passed to the server as is.
            If Huella.IdDedo = DedoSeleccionado Then Huella.Eliminacion = CStr(Now)
        Next
        btnCapturar.Visible = True
        btnEliminar.Left = btnCapturar.Left : btnEliminar.Top = btnCapturar.Top
        btnEliminar.Visible = False
    End Sub

    ''' <summary>
    ''' Sends the list to the server. Unsaved unmarked entries are uploaded, and saved marked
    ''' entries are sent as updates. All other entries send nothing. For each send, up to four
    ''' server addresses are tried in turn.
    ''' </summary>
    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Dim Huella As New MxCl_Huella
        Dim IDHuella As Long
        Dim i As Int32
        Dim IntentosFallidos As Int32
        Dim SincronizacionWS As New MxWs_Huella.MxWs_SincronizaHuella


        IDHuella = 0
        i = 0
        IntentosFallidos = 0
        For Each Huella In oPersona.Huellas
            ' An entry with IdHuella 0 and Eliminacion set is skipped, so a print captured and
            ' deleted before saving never reaches the server.
            If Huella.IdHuella = 0 Then 'INGRESAR NUEVA HUELLA
                If Huella.Eliminacion = "" Then
                    For i = 1 To 4
                        IDHuella = 0
                        ' For i = 2 the URL is VarDireccion, then the configured HTTP2 value, then
                        ' the fixed asmx path.
                        SincronizacionWS.Url = VarDireccion & ExtraerValoresXML(FileConf, "HTTP" & i.ToString) & "/WebService/MxWs_SincronizaHuella.asmx"
                        Try
                            IDHuella = SincronizacionWS.Subir_Huella(Huella.IdHuella, Huella.IdCliente, Huella.IdPersonal, Huella.IdDedo, Huella.IdCRC32, Huella.Huella, _
                                                                    Huella.HuellaBMP, Huella.Resolucion, Huella.Actualizacion, Huella.Eliminacion, NumPunto, PassCliente)
                            ' Storing the server id moves the entry out of the upload branch, so a
                            ' second Grabar press won't upload it again.
                            Huella.IdHuella = IDHuella 'Asigna el ID definitivo del servidor central'
                        Catch ex As Exception
                            IDHuella = 0
                        End Try
                        ' A nonzero id ends the tries at the first server that accepts. An
                        ' exception or a zero return falls through to the next address.
                        If IDHuella <> 0 Then Exit For
                        ' The flag is set only when the fourth address also fails. For example,
                        ' failures on 1 to 3 and success on 4 leave it at 0.
                        If i = 4 Then IntentosFallidos = 1
                    Next
                End If
            Else 'ACTUALIZACION DE ESTADOS
                ' Saved entries without Eliminacion are skipped. Marked saved entries keep their
                ' id and mark, so each press of Grabar sends them again.
                If Huella.Eliminacion <> "" Then
                    For i = 1 To 4
                        IDHuella = 0 'SINO MARCARA ERROR DE HUELLA INEXISTENTE
                        SincronizacionWS.Url = VarDireccion & ExtraerValoresXML(FileConf, "HTTP" & i.ToString) & "/WebService/MxWs_SincronizaHuella.asmx"
                        Try
                            ' Here the returned id is used only as a success signal;
                            ' Huella.IdHuella is left unchanged.
                            IDHuella = SincronizacionWS.Subir_Huella(Huella.IdHuella, Huella.IdCliente, Huella.IdPersonal, Huella.IdDedo, Huella.IdCRC32, Huella.Huella, _
                                                                    Huella.HuellaBMP, Huella.Resolucion, Huella.Actualizacion, Huella.Eliminacion, NumPunto, PassCliente)
                        Catch ex As Exception
                            IDHuella = 0
                        End Try
                        If IDHuella <> 0 Then Exit For
                        If i = 4 Then IntentosFallidos = 1
                    Next
                End If
            End If
        Next
        ' A print that no server took sets the flag. While it is set the form stays open with the
        ' pending entries, so Grabar can be pressed again.
        If IntentosFallidos = 1 Then MsgBox("NO SE HA PODIDO ESTABLECER CONEXION CON EL SERVIDOR CENTRAL, SI DESEA INTERTAR NUEVAMENTE PRESIONE 'GRABAR', SINO CANCELE", MsgBoxStyle.Information, "ADVERTENCIA")
        SincronizacionWS = Nothing
        If IntentosFallidos = 0 Then Close()
    End Sub

    ''' <summary>
    ''' Label9 shows the raw cursor coordinates. Each finger is a hard-coded open rectangle in
    ''' pbManos coordinates, and these rectangles must match those in pbManos_MouseDown.
    ''' </summary>
    Private Sub pbManos_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbManos.MouseMove
        Label9.Text = e.X & "," & e.Y
        Dim Posicion As Point
        Dim Dedo As Boolean
        Posicion.X = e.X : Posicion.Y = e.Y
        Dedo = False
        ' For example, e.X 320 and e.Y 120 fall inside 304 to 344 and 94 to 150, so the tip reads
        ' Pulgar Derecho. The ten tests are independent, so a later match would override an
        ' earlier text.
        If Posicion.X > 304 And Posicion.X < 344 And Posicion.Y > 94 And Posicion.Y < 150 Then ToolTipDedos.Text = "Pulgar Derecho" : Dedo = True
        If Posicion.X > 278 And Posicion.X < 298 And Posicion.Y > 17 And Posicion.Y < 55 Then ToolTipDedos.Text = "Índice Derecho" : Dedo = True
        If Posicion.X > 243 And Posicion.X < 269 And Posicion.Y > 7 And Posicion.Y < 45 Then ToolTipDedos.Text = "Medio Derecho" : Dedo = True
        If Posicion.X > 207 And Posicion.X < 236 And Posicion.Y > 17 And Posicion.Y < 45 Then ToolTipDedos.Text = "Anular Derecho" : Dedo = True
        If Posicion.X > 183 And Posicion.X < 210 And Posicion.Y > 45 And Posicion.Y < 70 Then ToolTipDedos.Text = "Meñique Derecho" : Dedo = True
        If Posicion.X > 4 And Posicion.X < 54 And Posicion.Y > 100 And Posicion.Y < 123 Then ToolTipDedos.Text = "Pulgar Izquerdo" : Dedo = True
        If Posicion.X > 50 And Posicion.X < 76 And Posicion.Y > 19 And Posicion.Y < 49 Then ToolTipDedos.Text = "Índice Izquerdo" : Dedo = True
        If Posicion.X > 82 And Posicion.X < 106 And Posicion.Y > 7 And Posicion.Y < 38 Then ToolTipDedos.Text = "Medio Izquerdo" : Dedo = True
        If Posicion.X > 115 And Posicion.X < 139 And Posicion.Y > 16 And Posicion.Y < 41 Then ToolTipDedos.Text = "Anular Izquerdo" : Dedo = True
        If Posicion.X > 145 And Posicion.X < 160 And Posicion.Y > 43 And Posicion.Y < 72 Then ToolTipDedos.Text = "Meñique Izquerdo" : Dedo = True

        If Dedo = True Then
            ToolTipDedos.Visible = True
            ' Panel and picture offsets turn picture coordinates into form coordinates. The 20 and
            ' 25 place the tip up and left of the cursor; with pbManos.Left 10 and pnlHuellas.Left
            ' 5, e.X 320 gives Left 315.
            ToolTipDedos.Left = Posicion.X + pbManos.Left + pnlHuellas.Left - 20
            ToolTipDedos.Top = Posicion.Y + pbManos.Top + pnlHuellas.Top - 25
        Else
            ToolTipDedos.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Maps a click to a finger number using the same rectangles as MouseMove. ElseIf picks the
    ''' first match, and a click outside all of them gives 0.
    ''' </summary>
    Private Sub pbManos_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbManos.MouseDown
        Dim Posicion As Point
        Dim Dedo As Boolean
        Posicion.X = e.X : Posicion.Y = e.Y
        Dedo = False
        lblAccionDedo.Text = "Dedo seleccionado: " & vbNewLine & vbNewLine
        If Posicion.X > 304 And Posicion.X < 344 And Posicion.Y > 94 And Posicion.Y < 150 Then
            DedoSeleccionado = 1 : lblAccionDedo.Text &= "Pulgar Derecho" : Dedo = True
        ElseIf Posicion.X > 278 And Posicion.X < 298 And Posicion.Y > 17 And Posicion.Y < 55 Then
            DedoSeleccionado = 2 : lblAccionDedo.Text &= "Índice Derecho" : Dedo = True
        ElseIf Posicion.X > 243 And Posicion.X < 269 And Posicion.Y > 7 And Posicion.Y < 45 Then
            DedoSeleccionado = 3 : lblAccionDedo.Text &= "Medio Derecho" : Dedo = True
        ElseIf Posicion.X > 207 And Posicion.X < 236 And Posicion.Y > 17 And Posicion.Y < 45 Then
            DedoSeleccionado = 4 : lblAccionDedo.Text &= "Anular Derecho" : Dedo = True
        ElseIf Posicion.X > 183 And Posicion.X < 210 And Posicion.Y > 45 And Posicion.Y < 70 Then
            DedoSeleccionado = 5 : lblAccionDedo.Text &= "Meñique Derecho" : Dedo = True
        ElseIf Posicion.X > 4 And Posicion.X < 54 And Posicion.Y > 100 And Posicion.Y < 123 Then
            DedoSeleccionado = 6 : lblAccionDedo.Text &= "Pulgar Izquerdo" : Dedo = True
        ElseIf Posicion.X > 50 And Posicion.X < 76 And Posicion.Y > 19 And Posicion.Y < 49 Then
            DedoSeleccionado = 7 : lblAccionDedo.Text &= "Índice Izquerdo" : Dedo = True
        ElseIf Posicion.X > 82 And Posicion.X < 106 And Posicion.Y > 7 And Posicion.Y < 38 Then
            DedoSeleccionado = 8 : lblAccionDedo.Text &= "Medio Izquerdo" : Dedo = True
        ElseIf Posicion.X > 115 And Posicion.X < 139 And Posicion.Y > 16 And Posicion.Y < 41 Then
            DedoSeleccionado = 9 : lblAccionDedo.Text &= "Anular Izquerdo" : Dedo = True
        ElseIf Posicion.X > 145 And Posicion.X < 160 And Posicion.Y > 43 And Posicion.Y < 72 Then
            DedoSeleccionado = 10 : lblAccionDedo.Text &= "Meñique Izquerdo" : Dedo = True
        Else
            DedoSeleccionado = 0 : lblAccionDedo.Text &= "" : Dedo = False
        End If
        lblAccionDedo.Visible = Dedo
        ' A finger with live prints shows Eliminar, and a finger without them shows Capturar. A
        ' click outside any finger hides both, because Dedo is False there.
        If DedoSeleccionado > 0 Then
            If ExisteHuella(DedoSeleccionado) = True Then
                btnEliminar.Visible = Dedo
                btnEliminar.Left = Me.btnCapturar.Left : btnEliminar.Top = Me.btnCapturar.Top
                btnCapturar.Visible = Not Dedo
            Else
                btnCapturar.Visible = Dedo
                btnEliminar.Left = Me.btnCapturar.Left : btnEliminar.Top = Me.btnCapturar.Top
                btnEliminar.Visible = Not Dedo
            End If
        Else
            btnCapturar.Visible = Dedo
            btnEliminar.Left = Me.btnCapturar.Left : btnEliminar.Top = Me.btnCapturar.Top
            btnEliminar.Visible = Dedo
        End If
    End Sub

    ''' <summary>
    ''' Returns True when any entry for the finger has no Eliminacion mark. It returns False on an
    ''' empty list or when every such entry is marked. Setting Huella to Nothing only clears the
    ''' loop variable.
    ''' </summary>
    Private Function ExisteHuella(ByVal IDDedo As Long) As Boolean
        Dim Huella As MxCl_Huella
        For Each Huella In oPersona.Huellas
            If Huella.IdDedo = IDDedo And Huella.Eliminacion = "" Then Huella = Nothing : Return True
        Next : Huella = Nothing : Return False
    End Function

#Region " Manejo de botones, eventos "

    ''' <summary>
    ''' Each button shows a hover image on MouseMove and its normal image on MouseLeave. The image
    ''' list index pairs are Cancelar 2 and 3, Grabar 4 and 5, Capturar 6 and 7, and Eliminar 8 and
    ''' 9.
    ''' </summary>
    Private Sub btnCapturar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnCapturar.MouseMove
        btnCapturar.Image = ImgListBotons.Images(7)
    End Sub

    Private Sub btnCapturar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCapturar.MouseLeave
        btnCapturar.Image = ImgListBotons.Images(6)
    End Sub

    Private Sub btnEliminar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnEliminar.MouseMove
        btnEliminar.Image = ImgListBotons.Images(9)
    End Sub

    Private Sub btnEliminar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEliminar.MouseLeave
        btnEliminar.Image = ImgListBotons.Images(8)
    End Sub


    Private Sub btnGrabar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGrabar.MouseLeave
        btnGrabar.Image = ImgListBotons.Images(4)
    End Sub

    Private Sub btnGrabar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnGrabar.MouseMove
        btnGrabar.Image = ImgListBotons.Images(5)
    End Sub

    Private Sub btnCancelar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnCancelar.MouseMove
        btnCancelar.Image = ImgListBotons.Images(3)
    End Sub

    Private Sub btnCancelar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.MouseLeave
        btnCancelar.Image = ImgListBotons.Images(2)
    End Sub

    ''' <summary>
    ''' Closing here sends nothing, so captures and delete marks made in this form are not passed to
    ''' the web service.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Close()
    End Sub
#End Region
End Class
