''' <summary>
''' A form that records which point this client runs at. On load it starts the capture object. Its
''' sensor event then switches between a message panel and the data-entry panel. On accept, the
''' typed point number is checked and the first configured address that answers returns the client
''' id. Both values are then written into the XML configuration and copied to its two backup files,
''' the reader licence is downloaded, and control passes to the repair executable. Cancelling or
''' closing the form ends the whole process.
''' </summary>
Public Class MxFr_IngresoPunto
    Inherits System.Windows.Forms.Form

    Private WithEvents oCaptura As PrilaVia.Capturadora
    Private URLPunto As String = "/WebService/MxWs_Personal.asmx"
    Private URLLicencia As String = "/WebService/MxWs_LicenciaLector.asmx"
    Private Salir As Boolean = False
    Private Mensaje As String

    Private Sub MxFr_IngresoPunto_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.PanelMsg.BackgroundImage = Me.ImageListPaneles.Images(0)
        oCaptura = New PrilaVia.Capturadora(Gr)
        oCaptura.InicializaCaptura()
    End Sub

    ''' <summary>
    ''' IDSensor holds the sensor name only while the reader is active and is empty otherwise.
    ''' </summary>
    Private Sub oCaptura_SensorActidado(ByVal Estado As Boolean) Handles oCaptura.SensorActidado
        ' With no active sensor the entry panel is hidden, so a point number can only be typed
        ' while the reader reports itself active.
        If Not Estado Then
            Me.PanelMsg.Visible = True
            Me.PanelDatos.Visible = False
            IDSensor = ""
        Else
            Me.PanelMsg.Visible = False
            Me.PanelDatos.Visible = True
            IDSensor = Me.oCaptura.SensorNombre
        End If
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim Punto As String

        If Validaciones() Then
            Punto = Trim(Me.TextBoxPunto.Text)

            Dim Ok As Boolean
            Ok = False


            Dim oLicLector As New MxClienteBioSign.MxWs_LicenciaLector.MxWs_LicenciaLector()

            Dim oConf As New MxStdBioSign.MxCL_ConfXML(FileConf)
            Dim direc As String

            ' Addresses are tried in configuration order, and the loop stops at the first call
            ' that returns without an exception. If every call throws, IdCliente keeps whatever
            ' value it already had, and the check below relies on that value.
            For Each direc In oConf.HttpColeccion
                Try
                    oLicLector.Url = VarDireccion & direc & URLLicencia
                    IdCliente = oLicLector.TraeClientePunto(PassCliente, Punto)
                    Ok = True
                Catch ex As System.Exception
                    Ok = False
                End Try
                If Ok Then Exit For
            Next


            ' A client id of zero counts as an unknown point: the error label is shown and nothing
            ' is saved.
            If IdCliente = 0 Then
                Me.LabelError.Visible = True
            Else
                Me.LabelError.Visible = False

                ' Si esta todo OK, se actualiza el archivo XML de configuracion
                Dim oCl As New MxStdBioSign.MxCL_ConfXML(FileConf)
                oCl.GrabaValoresXML(FileConf, "IDPUNTO", Me.TextBoxPunto.Text.Trim)
                oCl.GrabaValoresXML(FileConf, "IDCLIENTE", CStr(IdCliente))


                ' Both backups are copied only after both values have been written, so they hold
                ' the updated point and client.
                CopiaArchivo(FileConf, FileConfBck)
                CopiaArchivo(FileConf, FileConfBck2)

                NumPunto = Me.TextBoxPunto.Text.Trim

                Dim Err As String = ""
                Dim Resultado As Boolean = False

                ' If the licence download fails, its error text is shown and End stops the process
                ' at once, so the repair step never runs.
                Resultado = DescargarLicenciaLector(CLng(NumPunto), Err)
                If Not Resultado Then
                    MessageBox.Show(Err)
                    End
                Else
                    Repara_TraeBD()
                End If
            End If
        Else
            MessageBox.Show("Error de Validación - Error de validacion en los campos " & vbCr & Mensaje, "Validacion", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub Repara_TraeBD()
        Dim oCl As MxStdBioSign.MxCL_ConfXML

        ' The repair tool is started only when its executable exists in DirWork. The form then
        ' closes and the application exits. Otherwise the failure is only logged and the form
        ' stays open.
        If Existe_Ejecutable(DirWork, "MxReparador.exe") Then
            oCl = New MxStdBioSign.MxCL_ConfXML(FileConf)
            oCl.EscribirLog(DirLog, "Se procedera a ejecutar reparador.", 1)
            Lanzar_AppReparadorBD("MxReparador", "MxClienteBioSign", "SILENCIO")
            Salir = True
            GC.Collect()
            Me.Close()
            Application.Exit()
        Else
            oCl = New MxStdBioSign.MxCL_ConfXML(FileConf)
            oCl.EscribirLog(DirLog, "Error, no se encuentra el ejecutable de reparacion de base de datos.", 1)
        End If
        oCl = Nothing

    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        End
    End Sub

    Private Function Validaciones() As Boolean
        Dim resultado As Boolean = True
        Mensaje = ""
        ' Blank or non-numeric input fails, and each problem adds one " * " line to Mensaje for
        ' the dialog. For example, "abc" gives False with the single line about characters.
        If Me.TextBoxPunto.Text.Trim = "" Then
            resultado = False
            Mensaje = Mensaje & " * " & "Número del Punto" & vbCr
        Else
            If Not IsNumeric(Me.TextBoxPunto.Text.Trim) Then
                resultado = False
                Mensaje = Mensaje & " * " & "El Número del Punto no acepta caracteres" & vbCr
            End If
        End If
        Return resultado
    End Function

    ''' <summary>
    ''' Every close, including the one in Repara_TraeBD, ends the process here.
    ''' </summary>
    Private Sub MxFr_IngresoPunto_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        End
    End Sub

    Private Sub PanelDatos_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PanelDatos.Paint

    End Sub
End Class
