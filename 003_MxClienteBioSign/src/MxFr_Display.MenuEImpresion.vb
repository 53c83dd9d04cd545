' Handles the display form's visible states, its tray-menu actions and the printing of a mark
' receipt. The show and hide routines toggle opacity, top-most state and the clock timer instead
' of recreating the form. The menu handlers pause fingerprint capture or the sync timer around
' modal work and restore it afterwards. The Salir flag and the shutdown flag set in WndProc
' together decide whether the Closing handler lets the form close. Imprimir chooses an output path
' from the configured IMPRESORA value, and the PrintPage handler reads the texts it leaves in
' VariableAux and ValorAux.
Imports MxStdBioSign
Imports System.IO
Imports System.IO.Ports
Imports ADODB
Imports PrilaVia.Definiciones_Generales

Partial Public Class MxFr_Display
    Inherits MxFr_Display3

    ''' <summary>
    ''' Shows FechaHoraReal in lblHora. Refresh forces an immediate repaint instead of waiting for
    ''' the next paint cycle.
    ''' </summary>
    Private Sub Actualizahoradisplay()

        lblHora.Text = FechaHoraReal.ToString

        lblHora.Refresh()

    End Sub

    ''' <summary>
    ''' Full restore of the display: any open key-entry form is closed and disposed first, then the
    ''' form is made visible, opaque, top-most and focused with the clock timer running.
    ''' </summary>
    Private Sub Muestrate()

        If Not IsNothing(obx_FrmMarcacion) Then
            obx_FrmMarcacion.Close()
            obx_FrmMarcacion.Dispose()
        End If
        Me.Visible = True
        TimerHora.Enabled = True
        Actualizahoradisplay()
        Me.Opacity = 1
        Me.TopMost = True
        Me.Activate()
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Lighter variant used in key mode: it leaves Visible and the key-entry form alone, because
    ''' the caller still owns and disposes that form.
    ''' </summary>
    Private Sub Muestrate_ModoNormal()

        TimerHora.Enabled = True
        Actualizahoradisplay()
        Me.Opacity = 1
        Me.Activate()
        Me.TopMost = True
    End Sub

    ''' <summary>
    ''' Hides by setting opacity to 0 rather than Visible, so the form stays alive. The person and
    ''' shift labels are cleared so the next mark starts blank.
    ''' </summary>
    Public Sub Apagate()

        Me.Opacity = 0

        Me.ShowInTaskbar = False
        Me.lblTurno.Text = ""
        Me.lblPersona.Text = ""
        Retorna_MSG("ST")

    End Sub

    ''' <summary>
    ''' DisplayLectura and DisplayMensaje both switch to the message panel. Only DisplayMensaje sets
    ''' its text, while DisplayLectura sends the ST message instead.
    ''' </summary>
    Private Sub DisplayLectura()

        switch_Paneles(Panel_Activo.Panel_Mensaje)

        Retorna_MSG("ST")

    End Sub

    Private Sub DisplayMensaje(ByVal Mensaje As String)

        switch_Paneles(Panel_Activo.Panel_Mensaje)
        LblMensaje.Text = Mensaje

    End Sub

    Private Sub DisplayRegistro()

        switch_Paneles(Panel_Activo.Panel_Botones)

    End Sub

    ''' <summary>
    ''' Key-based marking: when no key-entry form exists, a new connection is opened and handed to a
    ''' modal key-entry form, and a non-zero Id_Persona switches to key mode. If a form already
    ''' exists, it is only brought to the top.
    ''' </summary>
    Private Sub mnuMarcacionClave_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs)
        Dim Conn As OleDb.OleDbConnection
        FlagMarcaRut = False
        Apagate()
        If IsNothing(obx_FrmMarcacion) Then
            Conn = New OleDb.OleDbConnection(strCon)
            Conn.Open()
            obx_FrmMarcacion = New MxFr_MarcacionClave()
            Try
                obx_FrmMarcacion.cnx_SQL = Conn
                obx_FrmMarcacion.ShowDialog()
                If obx_FrmMarcacion.Id_Persona <> 0 Then
                    FlagMarcaRut = True
                    ' Fingerprint capture stays stopped while key mode is active.
                    ' Deshabilita_ModoClave restarts it and clears FlagMarcaRut.
                    oCaptura.SensorActivado = False
                    oCaptura.FinalizaCaptura()
                    Muestrate_ModoNormal()
                    ' The activation time and the started TimerControlClave mark the beginning of
                    ' the key-mode period.
                    FechaHoraActivado = FechaHoraReal()
                    TimerControlClave.Enabled = True
                    TimerControlClave.Start()

                    ' Bloque_Inicial runs on the same connection, before the Finally block
                    ' disposes it.
                    Bloque_Inicial(Conn, FlagMarcaRut, obx_FrmMarcacion.Id_Persona)
                End If
            Finally
                ' The connection and form are disposed and the field is reset to Nothing whether
                ' or not a person was entered, so the next click creates a fresh pair.
                Conn.Dispose()
                Conn = Nothing
                obx_FrmMarcacion.Dispose()
                obx_FrmMarcacion = Nothing
            End Try
        Else
            obx_FrmMarcacion.TopMost = True
        End If


    End Sub

    ''' <summary>
    ''' Salir must be True before Close; otherwise MxFr_Display_Closing cancels the close.
    ''' </summary>
    Private Sub mnitmSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If Ico_Actualizacion.Visible = True Then
            Ico_Actualizacion.Visible = False
        End If

        Salir = True
        ApagarTimerBandera()
        Gr.Finalize()
        Me.Close()
    End Sub

    Private Sub mnuSelecImpresora_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs)
        Dim Fr_SelImpresora As MxFr_Tickets
        Fr_SelImpresora = New MxFr_Tickets
        Fr_SelImpresora.ShowDialog()
        Fr_SelImpresora.Dispose()
        Fr_SelImpresora = Nothing
    End Sub

    ''' <summary>
    ''' A forced sync runs only when none is in progress. The sync timer is paused, and
    ''' SHOWDIALOGSYNC is written as 1 for the duration of Sincronizar and FechasdeProceso, then
    ''' back to 0 before the timer resumes.
    ''' </summary>
    Private Sub mnuForzeSin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim mx As MxCL_ConfXML

        If FlagSincronizando = False Then

            oProcesos.ApagarTimer()
            mx = New MxCL_ConfXML(FileConf)
            mx.GrabaValoresXML(FileConf, "SHOWDIALOGSYNC", "1")
            oProcesos.Sincronizar()
            oProcesos.FechasdeProceso()
            mx.GrabaValoresXML(FileConf, "SHOWDIALOGSYNC", "0")
            oProcesos.EncenderTimer()

        End If
    End Sub

    ''' <summary>
    ''' Enrolment stops capture, resets and hides the form, and runs Enrolar with enRolando set. It
    ''' then forces a sync through mnuForzeSin_Click before capture is restarted.
    ''' </summary>
    Private Sub mnuEnrolamiento_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        oCaptura.FinalizaCaptura()
        ApagaTimerAccion()
        Reinicio_Form()
        Me.Opacity = 0
        Me.Visible = False

        enRolando = True
        Enrolar(Gr)

        mnuForzeSin_Click(sender, e)
        enRolando = False

        oCaptura.InicializaCaptura()

    End Sub

    ''' <summary>
    ''' Same exit sequence as mnitmSalir_Click, except that capture and the action timer are stopped
    ''' and the form is reset and hidden first.
    ''' </summary>
    Private Sub mnuSalir_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs)

        oCaptura.FinalizaCaptura()
        ApagaTimerAccion()
        Reinicio_Form()
        Me.Opacity = 0
        Me.Visible = False

        Salir = True
        Gr.Finalize()

        Me.Close()

    End Sub

    Private Sub ni_Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Muestrate()
        oCaptura.InicializaCaptura()

    End Sub

    Private Sub mnuAcerca_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frmAbout As MxFr_AcercaDe
        frmAbout = New MxFr_AcercaDe
        frmAbout.ShowDialog()
        frmAbout.Dispose()
        frmAbout = Nothing
    End Sub

    ''' <summary>
    ''' bMarcaActiva keeps the day's-marks window from being shown twice. MxFr_Display_Activated
    ''' releases that window and clears the flag.
    ''' </summary>
    Private Sub mnuMarcacionesDia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try

            If bMarcaActiva = False Then
                frm_Marcaciones.Show()
                bMarcaActiva = True
            End If

        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message.ToString, "BIOSIGN", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' The repair first syncs, when no sync is running, using the same SHOWDIALOGSYNC bracketing as
    ''' mnuForzeSin_Click but without FechasdeProceso. It then launches MxReparador, and the launch
    ''' happens even when the sync was skipped. If the executable is not in DirWork, only a log line
    ''' is written.
    ''' </summary>
    Private Sub mnuRepararBD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Mx As MxCL_ConfXML

        If Existe_Ejecutable(DirWork, "MxReparador.exe") = True Then

            Mx = New MxCL_ConfXML(FileConf)
            Mx.EscribirLog(DirLog, "Se procedera a sincronizar.", 1)
            If FlagSincronizando = False Then
                oProcesos.ApagarTimer()
                Mx.GrabaValoresXML(FileConf, "SHOWDIALOGSYNC", "1")
                oProcesos.Sincronizar()
                Mx.GrabaValoresXML(FileConf, "SHOWDIALOGSYNC", "0")
                oProcesos.EncenderTimer()
            End If
            Mx.EscribirLog(DirLog, "Se procedera a ejecutar reparador.", 1)
            Call Lanzar_AppReparadorBD("MxReparador", "MxClienteBioSign", "SECUENCIA")
        Else
            Mx = New MxCL_ConfXML(FileConf)
            Mx.EscribirLog(DirLog, "Error, no se encuentra el ejecutable de reparacion de base de datos.", 1)
        End If
        Mx = Nothing

    End Sub

    ''' <summary>
    ''' Prints a receipt with NombrePersona, the shift label, a fixed caption, Variable and Valor.
    ''' An empty or Nothing IMPRESORA value prints nothing. Otherwise, one path is taken: serial
    ''' names com1 to com3, names containing the first checked text (written to LPT1), names
    ''' containing any of the three upper-case texts (through a PrintDocument), or else an installed
    ''' printer whose name matches exactly (raw string).
    ''' </summary>
    Public Sub Imprimir(ByVal Variable As String, ByVal Valor As String)

        Dim ClsXML As MxCL_ConfXML, ImpresoraAImprimir As String

        ClsXML = New MxCL_ConfXML(FileConf)
        ImpresoraAImprimir = ClsXML.ExtraerValoresXML(FileConf, "IMPRESORA")
        If ImpresoraAImprimir <> "" And ImpresoraAImprimir <> Nothing Then

            ' The comparison is case-insensitive through ToLower, and only com1, com2 and com3
            ' qualify, so a name such as COM4 falls through to the later branches.
            If ImpresoraAImprimir.ToLower = "com1" Or ImpresoraAImprimir.ToLower = "com2" Or ImpresoraAImprimir.ToLower = "com3" Then

                ' On this path, the caller's Valor is replaced by the current date and time, so
                ' the receipt shows the moment of printing.
                Valor = DateTime.Now
                LPTPORT = ImpresoraAImprimir.ToLower

                ' The port is opened as a Win32 handle and wrapped in a FileStream created with
                ' ownsHandle False, which is why CloseHandle is still called after the stream is
                ' closed.
                hPort = CreateFile(LPTPORT, GENERIC_WRITE, 2, Nothing, 3, 0&, 0)

                Dim handleObject As New System.IntPtr(hPort)

                Dim fileHandle As IntPtr = handleObject
                Dim fs As New FileStream(fileHandle, FileAccess.Write, False)
                Dim sr As New StreamWriter(fs)
                ' Each field is wrapped in double quotes and ended with CR LF; the first line is a
                ' lone quote.
                sr.Write(""""c)
                sr.Write(Chr(13))
                sr.Write(Chr(10))

                sr.Write(""""c)
                sr.Write(NombrePersona)
                sr.Write(""""c)
                sr.Write(Chr(13))
                sr.Write(Chr(10))

                sr.Write(""""c)
                sr.Write(Me.lblTurno.Text.Trim())
                sr.Write(""""c)
                sr.Write(Chr(13))
                sr.Write(Chr(10))

                sr.Write(""""c)
                sr.Write("Se ha Registrado: ")
                sr.Write(""""c)
                sr.Write(Chr(13))
                sr.Write(Chr(10))

                sr.Write(""""c)
                sr.Write(Variable)
                sr.Write(""""c)
                sr.Write(Chr(13))
                sr.Write(Chr(10))

                sr.Write(""""c)
                sr.Write(Valor)
                sr.Write(""""c)
                sr.Write(Chr(13))
                sr.Write(Chr(10))

                ' A fixed three-byte control sequence is written twice after the text lines.
                sr.Write(Chr(29))
                sr.Write(Chr(86))
                sr.Write(Chr(66))
                sr.Write(Chr(29))
                sr.Write(Chr(86))
                sr.Write(Chr(66))

                sr.Flush()
                sr.Close()
                fs.Close()
                retval = CloseHandle(hPort)
                ' Exit Sub keeps a serial name from also reaching the exact-name branch below,
                ' which would print a second time if an installed printer had the same name.
                Exit Sub
            End If

            ' Whatever the configured name is, this path always writes to LPT1.
            If InStr(ImpresoraAImprimir.ToLower, "zebra") > 0 Then
                LPTPORT = "LPT1"
                hPort = CreateFile(LPTPORT, GENERIC_WRITE, 2, Nothing, 3, 0&, 0)

                Dim handleObject As New System.IntPtr(hPort)

                Dim fileHandle As IntPtr = handleObject
                Dim fs As New FileStream(fileHandle, FileAccess.Write, False)
                Dim sr As New StreamWriter(fs)

                sr.WriteLine(" ")
                sr.WriteLine("N")

                ' Each text command places a quoted field at x 150, with y stepping by 30 from 0
                ' to 180, and the content lines sit between two -*- marker lines.
                sr.Write("A150,0,0,4,1,1,N,")
                sr.Write(""""c)
                sr.Write("-*-")
                sr.Write(""""c)
                sr.Write(Chr(13))
                sr.Write(Chr(10))

                sr.Write("A150,30,0,4,1,1,N,")
                sr.Write(""""c)
                sr.Write(NombrePersona)
                sr.Write(""""c)
                sr.Write(Chr(13))
                sr.Write(Chr(10))

                sr.Write("A150,60,0,4,1,1,N,")
                sr.Write(""""c)
                sr.Write(Me.lblTurno.Text.Trim)
                sr.Write(""""c)
                sr.Write(Chr(13))
                sr.Write(Chr(10))

                sr.Write("A150,90,0,4,1,1,N,")
                sr.Write(""""c)
                sr.Write("Se ha Registrado: ")
                sr.Write(""""c)
                sr.Write(Chr(13))
                sr.Write(Chr(10))

                sr.Write("A150,120,0,4,1,1,N,")
                sr.Write(""""c)
                sr.Write(Variable)
                sr.Write(""""c)
                sr.Write(Chr(13))
                sr.Write(Chr(10))

                sr.Write("A150,150,0,4,1,1,N,")
                sr.Write(""""c)
                sr.Write(Valor)
                sr.Write(""""c)
                sr.Write(Chr(13))
                sr.Write(Chr(10))

                sr.Write("A150,180,0,4,1,1,N,")
                sr.Write(""""c)
                sr.Write("-*-")
                sr.Write(""""c)
                sr.Write(Chr(13))
                sr.Write(Chr(10))

                sr.WriteLine("P1")
                sr.Flush()
                sr.Close()
                fs.Close()

                retval = CloseHandle(hPort)
            ElseIf InStr(ImpresoraAImprimir.ToUpper, "SEWOO") > 0 Or InStr(ImpresoraAImprimir.ToUpper, "VENDOR") > 0 Or InStr(ImpresoraAImprimir.ToUpper, "XEROX PHASER 3117") > 0 Then

                Dim objDoc As New System.Drawing.Printing.PrintDocument

                objDoc.PrinterSettings.PrinterName = ImpresoraAImprimir

                ' A new PrintDocument is built on each call, so the handler is attached once per
                ' document. The texts reach PrintDocument1_Print through VariableAux and ValorAux,
                ' which that handler clears after drawing.
                AddHandler objDoc.PrintPage, AddressOf PrintDocument1_Print

                ' IsValid is false when the configured name is not a usable printer; a warning box
                ' is shown and nothing is printed.
                If Not objDoc.PrinterSettings.IsValid Then

                    MessageBox.Show("Printer is not available.", "Program05", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                Else

                    objDoc.DocumentName = "BioSign"

                    VariableAux = Variable
                    ValorAux = Valor

                    objDoc.Print()

                End If

            Else
                ' Only an installed printer whose name matches exactly is used. Any error while
                ' sending is swallowed, and NombrePersona is cleared only when the send completes.
                If ValidaImpresora(ImpresoraAImprimir) = True Then
                    Try
                        Dim cadena As String
                        Dim dialogoImprimir As PrintDialog
                        dialogoImprimir = New PrintDialog()

                        cadena = NombrePersona & Chr(13) & Chr(10)
                        cadena = cadena + Me.lblTurno.Text & Chr(13) & Chr(10)
                        cadena = cadena + "Se ha Registrado: " & Chr(13) & Chr(10)
                        cadena = cadena + Variable & Chr(13) & Chr(10) & Valor & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                        ' The tail Chr(29) & "VB" equals the three-byte sequence written on the
                        ' serial path, here followed by a NUL.
                        cadena = cadena + Chr(29) & "VB" & Chr(0)

                        dialogoImprimir.PrinterSettings = New System.Drawing.Printing.PrinterSettings()
                        RawPrinterHelper.SendStringToPrinter(ImpresoraAImprimir, cadena)

                        NombrePersona = ""
                    Catch ex As Exception
                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws one page in points, placing four text blocks at x 8 and advancing the top by 1.5 line
    ''' heights each time. Example: a font height of 13.8 points gives iLineHeight 12 (11.8
    ''' rounded), each step adds 6 and then 12, and the blocks start at y 3, 21, 39 and 57.
    ''' </summary>
    Private Sub PrintDocument1_Print(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Dim iTop As Int32 = 3
        Dim iLeft As Int32 = 8
        Dim font As New Font("Microsoft Sans Serif", 10)
        Dim iLineHeight As Int32

        e.Graphics.PageUnit = System.Drawing.GraphicsUnit.Point

        iLineHeight = font.GetHeight(e.Graphics) - 2

        e.Graphics.DrawString(NombrePersona, font, System.Drawing.Brushes.Black, iLeft, iTop)

        iTop += iLineHeight * 0.5
        iTop += iLineHeight

        e.Graphics.DrawString(Me.lblTurno.Text, font, System.Drawing.Brushes.Black, iLeft, iTop)

        iTop += iLineHeight * 0.5
        iTop += iLineHeight

        e.Graphics.DrawString("Se ha Registrado:", font, System.Drawing.Brushes.Black, iLeft, iTop)

        iTop += iLineHeight * 0.5
        iTop += iLineHeight

        ' The embedded CR LF pairs make DrawString put Variable and Valor on separate lines within
        ' one call.
        e.Graphics.DrawString(VariableAux & Chr(13) & Chr(10) & ValorAux & Chr(13) & Chr(10) & Chr(13) & Chr(10), font, System.Drawing.Brushes.Black, iLeft, iTop)

        iTop += iLineHeight * 0.5
        iTop += iLineHeight

        ' The shared texts are cleared after drawing, so a later print cannot reuse stale values.
        VariableAux = ""
        ValorAux = ""

        e.HasMorePages = False

    End Sub

    ''' <summary>
    ''' Scans every installed printer and returns True if any name equals Nombre exactly
    ''' (case-sensitive). There is no early exit, and an empty printer list gives False.
    ''' </summary>
    Public Function ValidaImpresora(ByVal Nombre As String) As Boolean
        Dim strPrint As String
        ValidaImpresora = False
        For Each strPrint In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            If strPrint.ToString = Nombre Then
                ValidaImpresora = True
            End If
        Next
    End Function
    ''' <summary>
    ''' Creates the flag-check timer on first use, then enables and restarts it with the
    ''' lapso_VerBandera interval on every call.
    ''' </summary>
    Private Function Activa_Ver_Flag()
        If IsNothing(TmrVerificaBandera) Then
            TmrVerificaBandera = New System.Timers.Timer

        End If
        TmrVerificaBandera.Enabled = True
        TmrVerificaBandera.Interval = lapso_VerBandera
        TmrVerificaBandera.Start()
    End Function

    ''' <summary>
    ''' A shutdown flagged by WndProc lets the close proceed, and End terminates the application at
    ''' once. Otherwise, the close is cancelled unless a menu exit set Salir, so closing the window
    ''' by other means keeps the form running.
    ''' </summary>
    Private Sub MxFr_Display_Closing(ByVal sender As System.Object, _
    ByVal e As System.ComponentModel.CancelEventArgs)

        If SystemShutdown = True Then
            e.Cancel = False
            End
        ElseIf Salir = False Then
            e.Cancel = True
        End If

    End Sub

    Private Sub Ico_Actualizacion_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs)

        oProcesos.frmActualizador.Show()

    End Sub

    ' Override WndProc
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' WM_QueryEndSession - a registered Windows Message for
        ' when a Windows shutdown/logoff starts.
        If m.Msg = WM_QUERYENDSESSION Then
            ' The flag is set before MyBase.WndProc processes the message, so any close handling
            ' that follows already sees it.
            SystemShutdown = True
        End If
        MyBase.WndProc(m)
    End Sub

    ' Property
    Private Property SystemShutdown() As Boolean
        Get
            Return m_SystemShutdown
        End Get
        Set(ByVal Value As Boolean)
            m_SystemShutdown = Value
        End Set
    End Property

    ''' <summary>
    ''' Each time the display is activated, an open day's-marks form is disposed and released and
    ''' bMarcaActiva is reset, so the menu can show it again. Errors here are ignored.
    ''' </summary>
    Private Sub MxFr_Display_Activated(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            If Not frm_Marcaciones Is Nothing Then
                frm_Marcaciones.Dispose()
                frm_Marcaciones.Close()
                frm_Marcaciones = Nothing
                bMarcaActiva = False
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Leaves key mode by stopping TimerControlClave, restarting fingerprint capture and clearing
    ''' FlagMarcaRut, which reverses the setup done in mnuMarcacionClave_Click.
    ''' </summary>
    Public Sub Deshabilita_ModoClave()
        TimerControlClave.Enabled = False
        TimerControlClave.Stop()
        oCaptura.InicializaCaptura()
        FlagMarcaRut = False
    End Sub
End Class
