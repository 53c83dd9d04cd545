' Identifies a fingerprint against the stored templates, sends the recognised person to the
' attendance algorithm that fits their state, handles the context-menu actions and prints the
' marking ticket for the display form. Existe_Huella_BD compares the probe template held by
' oReconocimiento with every active stored template and returns the ID of the best-scoring person.
' Ejecucion_Algoritmos then loads that person's parameters and shift assignment and chooses the
' presence, complete or incomplete algorithm. Menu handlers stop and restart the capture object,
' the timers and synchronisation around modal work such as key marking and enrolment. The Salir
' and SystemShutdown flags decide in the Closing handler whether the form may really close.
Imports System.Drawing.Printing
Imports PrilaVia
Imports PrilaVia.Definiciones_Generales

Partial Public Class MxFr_Display2
    Inherits MxFr_Display3

#Region "Reconocimiento de Huellas y Cambio de Estado"

    ''' <summary>
    ''' Returns the MX01_ID of the person whose matches scored highest, or 0 when no stored template
    ''' matched. oReconocimiento must already exist (ni_Ok_Click creates it), because the probe is
    ''' loaded into it before the scan. The scan is linear over every row, so its time grows with
    ''' the number of stored fingerprints, and the log reports both the time and that count.
    ''' </summary>
    Private Function Existe_Huella_BD(ByVal Template As TTemplate, ByRef cnBaseAux As OleDb.OleDbConnection) As Long
        Dim UniversoAnterior As Long
        Dim PuntajeIdentifica As Long
        Dim TiempoReconocimiento As Double
        Dim PuntajeEncontrada As Double
        Dim MxConfLogx As MxStdBioSign.MxCL_ConfXML
        Dim oComand As OleDb.OleDbCommand
        Dim ObjPuntaje As MxCl_PuntajeHuella
        Dim oReader As OleDb.OleDbDataReader
        Dim ExisteAuten As Boolean
        Dim PuntajeMayor As Long
        Dim TimeAux As TimeSpan
        Dim Tiempo As Integer
        ' Keyed by "personId,fingerId", so repeated matches on the same finger of the same person
        ' add into one entry, while two different fingers of one person compete as separate
        ' entries.
        Dim ListaPotenciaAux As SortedList = New SortedList
        Dim sqlCadena As String
        Dim x_FechaHoraInicio As DateTime
        Dim parm_Template As TTemplate
        ' Inicializar variables
        UniversoAnterior = 0
        PuntajeMayor = 0

        MxConfLogx = New MxStdBioSign.MxCL_ConfXML(FileConf)
        TiempoReconocimiento = 0
        x_FechaHoraInicio = Now
        MxConfLogx.EscribirLog(DirLog, "------------------------------------------------------", 1)
        MxConfLogx.EscribirLog(DirLog, "Fecha Hora Servidor: " & FechaHoraReal, 1)
        MxConfLogx.EscribirLog(DirLog, "Se inicia el reconocimiento en la base de datos.", 1)
        ' Sets the searched template and the tolerance once, so each later IdentificaTemplates
        ' call compares one candidate against this probe.
        oReconocimiento.TemplateBuscado(Template, Tolerancia)
        ' Only rows with a null FECHAELIMINACION are candidates, so deleted fingerprints never
        ' take part in recognition.
        sqlCadena = " SELECT mx03_id,MX01_ID,MX03_HUELLA,MX03_IDDEDO   " & _
                    " FROM   MX03_HUELLA                               " & _
                    " WHERE  FECHAELIMINACION IS NULL                  "
        oComand = New OleDb.OleDbCommand(sqlCadena, cnBaseAux)
        oReader = oComand.ExecuteReader
        ' One TTemplate is reused for every row, and only its tpt bytes are replaced on each pass.
        parm_Template = New TTemplate
        Do While oReader.Read
            parm_Template.tpt = CType(oReader.Item("MX03_HUELLA"), Byte())
            ExisteAuten = oReconocimiento.IdentificaTemplates(parm_Template, PuntajeIdentifica)
            ' Counts every row read, matched or not; this is the universe size written to the log.
            UniversoAnterior = UniversoAnterior + 1
            If ExisteAuten = True Then
                ' First match for this person and finger creates the entry with the current score
                ' and a match count of 1.
                If ListaPotenciaAux.Contains(oReader.Item("MX01_ID") & "," & oReader.Item("MX03_IDDEDO")) = False Then

                    ObjPuntaje = New MxCl_PuntajeHuella
                    ObjPuntaje.IdPersona = oReader.Item("MX01_ID")
                    ObjPuntaje.IdDedo = oReader.Item("MX03_IDDEDO")
                    ObjPuntaje.PuntajeAcumulado = PuntajeIdentifica
                    ObjPuntaje.NumEncuentro = 1
                    MxConfLogx.EscribirLog(DirLog, "Reconocio Persona ID: " & oReader.Item("MX01_ID") & ", Dedo:" & _
                     oReader.Item("MX03_IDDEDO") & ", Num. Encuentro:" & ObjPuntaje.NumEncuentro & _
                      ", Puntaje: " & PuntajeIdentifica, 1)
                    ListaPotenciaAux.Add(oReader.Item("MX01_ID") & "," & oReader.Item("MX03_IDDEDO"), ObjPuntaje)

                Else
                    ' A later match for the same key adds its score and raises the count. For
                    ' example, matches of 40 and then 35 on key "7,2" leave PuntajeAcumulado at 75
                    ' and NumEncuentro at 2.
                    ObjPuntaje = ListaPotenciaAux(oReader.Item("MX01_ID") & "," & oReader.Item("MX03_IDDEDO"))
                    ObjPuntaje.PuntajeAcumulado = ObjPuntaje.PuntajeAcumulado + PuntajeIdentifica
                    ObjPuntaje.NumEncuentro = ObjPuntaje.NumEncuentro + 1
                    MxConfLogx.EscribirLog(DirLog, "Reconocio Persona ID: " & oReader.Item("MX01_ID") & ", Dedo:" & _
                  oReader.Item("MX03_IDDEDO") & ", Num. Encuentro:" & ObjPuntaje.NumEncuentro & _
                   ", Puntaje: " & PuntajeIdentifica, 1)

                End If
            End If
        Loop

        oReader.Close()
        oComand = Nothing
        TimeAux = Now.Subtract(x_FechaHoraInicio)
        Tiempo = CInt(TimeAux.TotalMilliseconds)
        ' TiempoReconocimiento starts at 0, so it equals Tiempo.
        TiempoReconocimiento = TiempoReconocimiento + Tiempo
        MxConfLogx.EscribirLog(DirLog, "Tiempo Reconocimiento: " & _
                               TiempoReconocimiento & "ms , en un Universo de: " & UniversoAnterior & " huellas", 1)

        PuntajeEncontrada = 0
        ' Picks the entry with the highest accumulated score. Because the test is <=, a tie goes
        ' to the entry visited later, and SortedList visits entries in string-key order. Example:
        ' "7,2" with 75 and "9,1" with 80 gives person 9 with 80.
        For Each ObjPuntaje In ListaPotenciaAux.GetValueList
            If PuntajeEncontrada <= ObjPuntaje.PuntajeAcumulado Then
                PuntajeEncontrada = ObjPuntaje.PuntajeAcumulado
                PuntajeMayor = ObjPuntaje.IdPersona
            End If
        Next
        ListaPotenciaAux = Nothing
        parm_Template = Nothing

        ' PuntajeMayor stays 0 when the list was empty, which is how the caller sees "not found".
        If PuntajeMayor > 0 Then
            MxConfLogx.EscribirLog(DirLog, "El resultado del Reconocimiento Fue la Persona ID: " & PuntajeMayor, 1)
            MxConfLogx.EscribirLog(DirLog, "Con un puntaje total acumulado de: " & PuntajeEncontrada, 1)
        Else
            MxConfLogx.EscribirLog(DirLog, "No fue posible identificar la huella en la Base de Datos.", 1)
        End If

        MxConfLogx = Nothing
        oReader = Nothing
        Return PuntajeMayor
    End Function
    ''' <summary>
    ''' Stamps the last-use time on every MX03_HUELLA row of the person, not only the finger that
    ''' matched. Errors are written to the log and not rethrown, so a failed stamp never stops the
    ''' marking flow.
    ''' </summary>
    Private Sub ActualizaFHUsoHUella(ByVal IDPersonaAux As Long, ByRef cnBaseAux As OleDb.OleDbConnection)
        Dim strSql As String = ""
        Dim fh As DateTime
        Dim cmdRegistroEventos As OleDb.OleDbCommand

        ' OleDb binds "?" placeholders by position, so the two Parameters.Add calls must stay in
        ' this order: date first, then person ID.
        strSql = " Update MX03_HUELLA " & _
                 " Set MX03_FHUSOHUELLA=? Where MX01_ID= ?"
        Try
            cmdRegistroEventos = New OleDb.OleDbCommand(strSql, cnBaseAux)
            fh = FechaHoraReal()
            ' The time is sent as text in day/month/year form, so the database has to accept that
            ' layout for the update to succeed.
            cmdRegistroEventos.Parameters.Add("MX03_FHUSOHUELLA", Format(fh, "dd/MM/yyyy HH:mm:ss"))
            cmdRegistroEventos.Parameters.Add("MX01_ID", IDPersonaAux)

            cmdRegistroEventos.ExecuteNonQuery()
            cmdRegistroEventos = Nothing

        Catch ex As Exception
            Dim MxConfLogx As MxStdBioSign.MxCL_ConfXML
            MxConfLogx = New MxStdBioSign.MxCL_ConfXML(FileConf)
            MxConfLogx.EscribirLog(DirLog, "-", 1)
            MxConfLogx.EscribirLog(DirLog, "Error al registrar ultima fecha de uso de huellas", 1)
            MxConfLogx.EscribirLog(DirLog, "Error : " & ex.Message, 1)
            MxConfLogx = Nothing

        End Try

    End Sub

#End Region

#Region "Mensaje de actualizacion de Hora.s"
    ''' <summary>
    ''' Shows the clock value from FechaHoraReal on the label and forces an immediate repaint
    ''' instead of waiting for the message loop.
    ''' </summary>
    Private Sub Actualizahoradisplay()
        lblHora.Text = FechaHoraReal.ToString
        lblHora.Refresh()
    End Sub
#End Region

#Region "Ejecucion de Algoritmos Existentes, Dar ingreso, Presencia o Salida"

    ''' <summary>
    ''' Dispatches one recognised marking. The date and time is stored in FechasHoras, the helper
    ''' objects are rebuilt on the given connection, the person's parameters and shift assignment
    ''' for that date are read, and then one of AlgPresencia, AlgCompletos or AlgIncompleto is
    ''' called.
    ''' </summary>
    Private Sub Ejecucion_Algoritmos(ByVal objEmpleado As MxCL_Personal, ByVal FechaHora As Date, ByRef cnbase As OleDb.OleDbConnection)
        Dim IDPersonal As Double
        Dim DatosResultado As System.Data.DataTable
        Dim objControl As MxCl_RegEventos
        FechasHoras = FechaHora
        IDPersonal = objEmpleado.IdPersonal
        Dim oConfLogAux As MxStdBioSign.MxCL_ConfXML
        DatosResultado = New System.Data.DataTable
        oConfLogAux = New MxStdBioSign.MxCL_ConfXML(FileConf)
        objEvento = New MxCl_EvntNoAsign(cnbase)
        objpara = New MxCl_Parametro(cnbase)
        objAsigna = New MxCl_AsignacionTurnos(cnbase)
        objturno = New MxCl_Turno(cnbase)
        ObjConfXML = New MxStdBioSign.MxCL_ConfXML(FileConf)

        ' Stops the entry timer before processing starts.
        tmrIngreso.Enabled = False

        oConfLogAux.EscribirLog(DirLog, "Inicio Ejecuccion Algoritmo", 1)

        objpara.VeParametros(IDPersonal)
        oConfLogAux.EscribirLog(DirLog, "Lee asignaciòn de turno", 1)
        ' objpara.P5 comes from VeParametros, so the parameters must be read before the assignment
        ' lookup.
        objAsigna.LeeAsignacionTurnos(objpara.P5, IDPersonal, FechasHoras, 1)

        TA = objAsigna.mx10_ID
        Dim TAjornadaCerrada As Boolean
        ' The closed-journey check runs only when an assignment was found; otherwise
        ' TAjornadaCerrada keeps its default False.
        If TA <> 0 Then
            TAjornadaCerrada = objAsigna.Busca_AsigTurno_RegEvento_Cerrado(TA)
        End If

        oConfLogAux.EscribirLog(DirLog, "Turno Asignado: " & TA, 1)

        ' When the assigned shift's journey is already closed, the assignment is cleared. The
        ' marking is then handled as having no shift, and LeerTurno below receives MX04_ID 0.
        If TAjornadaCerrada = True Then
            TA = 0
            objAsigna.MX04_ID = 0
            objAsigna.mx10_ID = 0
            objAsigna.mx10_FH1 = Nothing
            objAsigna.mx10_FH2 = Nothing
            objAsigna.mx10_FH3 = Nothing
            objAsigna.mx10_FH4 = Nothing
        End If

        RegAsig = objpara.P4

        ' Lee el turno 

        objturno.LeerTurno(objAsigna.MX04_ID)

        objControl = New MxCl_RegEventos(cnbase)

        DatosResultado = objControl.Traer_ultimoReg(IDPersonal)


        ' An empty table means no open record for the person today. People who mark presence
        ' always go to AlgPresencia whether or not a record is open.
        If DatosResultado.Rows.Count = 0 Then
            oConfLogAux.EscribirLog(DirLog, "No se encontraron registros abiertos el dìa de hoy", 1)
            If objEmpleado.Presencia = 1 Then
                oConfLogAux.EscribirLog(DirLog, "Se detecto que la persona marca Presencia", 1)
                AlgPresencia(objEmpleado, FechaHora, cnbase)
            Else
                AlgCompletos(objEmpleado, FechaHora, cnbase)
            End If
        Else
            If objEmpleado.Presencia = 1 Then
                oConfLogAux.EscribirLog(DirLog, "Se detecto que la persona marca Presencia", 1)
                AlgPresencia(objEmpleado, FechaHora, cnbase)
            Else
                oConfLogAux.EscribirLog(DirLog, "Se encontro un registro abierto el dìa de hoy", 1)
                ' Only the open-record case passes the fetched rows and the same MxCl_RegEventos
                ' object on to the algorithm.
                AlgIncompleto(objEmpleado, FechaHora, cnbase, DatosResultado, objControl, 0)
            End If
        End If

        oConfLogAux = Nothing
    End Sub

#End Region

#Region "Menu Contextual"

    ''' <summary>
    ''' Closes and disposes any open key-marking form, then makes the display visible, topmost and
    ''' focused with the clock running.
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
    ''' Like Muestrate but leaves any key-marking form and the Visible state as they are, since it
    ''' is called while that form is still in use.
    ''' </summary>
    Private Sub Muestrate_ModoNormal()

        TimerHora.Enabled = True
        Actualizahoradisplay()
        Me.Opacity = 1
        Me.Activate()
        Me.TopMost = True

    End Sub
    ''' <summary>
    ''' Hides the form through Opacity 0 rather than Visible, clears the person and shift labels and
    ''' leaves the clock timer running.
    ''' </summary>
    Public Sub Apagate()
        Me.Opacity = 0
        TimerHora.Enabled = True
        Me.ShowInTaskbar = False

        lblTurno.Text = ""
        lblPersona.Text = ""
        Retorna_MSG("ST")
    End Sub

    ''' <summary>
    ''' The reading view and the message view share the message panel; the reading view also resets
    ''' the message through Retorna_MSG.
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
#End Region
    ''' <summary>
    ''' Marks attendance through the key form instead of a fingerprint. It only opens a new form
    ''' when none exists; otherwise it just brings the open one to the front.
    ''' </summary>
    Private Sub mnuMarcacionClave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim cnbase As OleDb.OleDbConnection
        FlagMarcaRut = False
        Apagate()
        If IsNothing(obx_FrmMarcacion) Then
                ' A dedicated connection is opened for the dialog and passed on to Bloque_Inicial,
                ' and the Finally block disposes it together with the form whether or not a person
                ' was chosen.
                cnbase = New OleDb.OleDbConnection(strCon)
            cnbase.Open()
            obx_FrmMarcacion = New MxFr_MarcacionClave
            Try
                obx_FrmMarcacion.cnx_SQL = cnbase
                    obx_FrmMarcacion.ShowDialog()
                ' A nonzero Id_Persona means the dialog identified someone. Fingerprint capture is
                ' stopped so the sensor cannot start a second marking while this one is processed.
                If obx_FrmMarcacion.Id_Persona <> 0 Then
                    FlagMarcaRut = True

                    oCaptura.SensorActivado = False
                    oCaptura.FinalizaCaptura()

                        Muestrate_ModoNormal()
                    FechaHoraActivado = FechaHoraReal()

                    ' TimerControlClave is started alongside FechaHoraActivado, which records when
                    ' this key-mode display began.
                    TimerControlClave.Enabled = True
                    TimerControlClave.Start()

                    Bloque_Inicial(cnbase, FlagMarcaRut, obx_FrmMarcacion.Id_Persona)

                End If
            Finally
                cnbase.Dispose()
                cnbase = Nothing
                obx_FrmMarcacion.Dispose()
                obx_FrmMarcacion = Nothing
            End Try
        Else
            obx_FrmMarcacion.TopMost = True
        End If
    End Sub

#Region "Menu Contextual"
    ''' <summary>
    ''' Salir must be set before Close, because the Closing handler cancels every close while Salir
    ''' is False and the system is not shutting down.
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

    Private Sub mnuSelecImpresora_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim obx_frmImpresoras As MxFr_Tickets
        obx_frmImpresoras = New MxFr_Tickets
        obx_frmImpresoras.ShowDialog()
        obx_frmImpresoras.Dispose()
        obx_frmImpresoras = Nothing
    End Sub

    ''' <summary>
    ''' The FlagSincronizando check keeps a second sync from starting while one is running.
    ''' </summary>
    Private Sub mnuForzeSin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If FlagSincronizando = True Then Exit Sub
        oProcesos.ApagarTimer()
        Dim ConfXML As MxStdBioSign.MxCL_ConfXML
        ConfXML = New MxStdBioSign.MxCL_ConfXML(FileConf)
        ' The config key SHOWDIALOGSYNC is 1 only for the duration of this manual sync and
        ' process-date update, and the process timer stays off for that whole time.
        ConfXML.GrabaValoresXML(FileConf, "SHOWDIALOGSYNC", "1")
        oProcesos.Sincronizar()
        oProcesos.FechasdeProceso()
        ConfXML.GrabaValoresXML(FileConf, "SHOWDIALOGSYNC", "0")
        oProcesos.EncenderTimer()
    End Sub

    ''' <summary>
    ''' Enrolment runs with capture stopped and the display hidden. enRolando is True only while
    ''' Enrolar and the following forced sync run, and capture restarts afterwards.
    ''' </summary>
    Private Sub mnuEnrolamiento_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        oCaptura.FinalizaCaptura()
        ApagaTimerAccion()
        Reinicio_Form()
        Me.Opacity = 0
        Me.Visible = False
        enRolando = True
        Enrolar(Gr)
        ' Reuses the forced-sync handler so the enrolled data is synchronised right away, subject
        ' to the same FlagSincronizando guard.
        mnuForzeSin_Click(sender, e)
        enRolando = False
        oCaptura.InicializaCaptura()
    End Sub

    Private Sub mnuSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        oCaptura.FinalizaCaptura()
        ApagaTimerAccion()
        Reinicio_Form()
        Me.Opacity = 0
        Me.Visible = False
        Salir = True
        Gr.Finalize()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Creates new capture and recognition objects on the same Gr instance and starts capture
    ''' before the form is shown, so Existe_Huella_BD has a recognizer to use.
    ''' </summary>
    Private Sub ni_Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        oCaptura = New Capturadora(Gr)
        oReconocimiento = New Reconocimiento(Gr)
        oCaptura.InicializaCaptura()
        Muestrate()
    End Sub

    Private Sub mnuAcerca_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim frmAcerca As MxFr_AcercaDe

        frmAcerca = New MxFr_AcercaDe
        frmAcerca.ShowDialog()
        frmAcerca.Dispose()
        frmAcerca = Nothing
    End Sub

#End Region

    ''' <summary>
    ''' bMarcaActiva allows only one daily-marks window at a time, and errors while opening it are
    ''' shown in a message box.
    ''' </summary>
    Private Sub mnuMarcacionesDia_Click(sender As System.Object, e As System.EventArgs)
        Try
            If bMarcaActiva = False Then

                frm_Marcaciones2 = New MxFr_MarcacionesDiarias2(Me)
                frm_Marcaciones2.Show()
                bMarcaActiva = True
            End If
        Catch ex As Exception

            MessageBox.Show("Error: " & ex.Message.ToString, "BIOSIGN", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' The repair tool is launched only if its executable is found in DirWork. Before that, a sync
    ''' runs unless one is already in progress, and unlike the manual sync the process dates are not
    ''' updated.
    ''' </summary>
    Private Sub mnuRepararBD_Click(sender As System.Object, e As System.EventArgs)
        Dim MxConfLogx As MxStdBioSign.MxCL_ConfXML
        If Existe_Ejecutable(DirWork, "MxReparador.exe") = True Then

            MxConfLogx = New MxStdBioSign.MxCL_ConfXML(FileConf)
            MxConfLogx.EscribirLog(DirLog, "Se procedera a sincronizar.", 1)
            If FlagSincronizando = False Then
                oProcesos.ApagarTimer()
                MxConfLogx.GrabaValoresXML(FileConf, "SHOWDIALOGSYNC", "1")
                oProcesos.Sincronizar()
                MxConfLogx.GrabaValoresXML(FileConf, "SHOWDIALOGSYNC", "0")
                oProcesos.EncenderTimer()
            End If
            MxConfLogx.EscribirLog(DirLog, "Se procedera a ejecutar reparador.", 1)
            Lanzar_AppReparadorBD("MxReparador", "MxClienteBioSign", "SECUENCIA")
        Else
            MxConfLogx = New MxStdBioSign.MxCL_ConfXML(FileConf)
            MxConfLogx.EscribirLog(DirLog, "Error, no se encuentra el ejecutable de reparacion de base de datos.", 1)
        End If
        MxConfLogx = Nothing

    End Sub

    ''' <summary>
    ''' Prints a marking ticket to the printer named by the IMPRESORA config value, and nothing is
    ''' printed when that value is empty. The branch is chosen from the name: a serial port name
    ''' gets raw text through a port handle, names containing "zebra" get label commands on LPT1,
    ''' three listed name fragments are printed as a page through PrintDocument, and any other
    ''' installed printer receives a raw string.
    ''' </summary>
    Sub Imprimir(ByVal Variable As String, ByVal Valor As String)
        Dim PrinterName As String
        Dim oConf As New MxStdBioSign.MxCL_ConfXML(FileConf)
        Dim outFile As IntPtr
        Dim binWriter As System.IO.StreamWriter
        Dim fs As System.IO.FileStream
        Dim pFD As SECURITY_ATTRIBUTES


        PrinterName = oConf.ExtraerValoresXML(FileConf, "IMPRESORA")


        If ((PrinterName = "") Or (PrinterName = Nothing)) Then
            Exit Sub
        End If
        If (PrinterName.ToLower = "com1") Or (PrinterName.ToLower = "com2") Or (PrinterName.ToLower = "com3") Then
            ' On the serial-port branch, the Valor passed in is replaced by the current date and
            ' time.
            Valor = Date.Now
            LPTPORT = PrinterName.ToLower
            ' The port is opened for writing and wrapped in a FileStream so StreamWriter can send
            ' the text, and both are closed before the handle is released with CloseHandle.
            hPort = CreateFile(LPTPORT, GENERIC_WRITE, 2, pFD, 3, 0, 0)
            outFile = New IntPtr(hPort)
            fs = New System.IO.FileStream(outFile, System.IO.FileAccess.Write, False)
            binWriter = New System.IO.StreamWriter(fs)

            binWriter.Write(""""c)
            binWriter.Write(Chr(13))
            binWriter.Write(Chr(10))
            binWriter.Write(""""c)
            binWriter.Write(NombrePersona)
            binWriter.Write(""""c)
            binWriter.Write(Chr(13))
            binWriter.Write(Chr(10))
            binWriter.Write(""""c)
            binWriter.Write(lblTurno.Text.Trim)
            binWriter.Write(""""c)
            binWriter.Write(Chr(13))
            binWriter.Write(Chr(10))
            binWriter.Write(""""c)
            binWriter.Write("Se ha Registrado: ")
            binWriter.Write(""""c)
            binWriter.Write(Chr(13))
            binWriter.Write(Chr(10))
            binWriter.Write(""""c)
            binWriter.Write(Variable)
            binWriter.Write(""""c)
            binWriter.Write(Chr(13))
            binWriter.Write(Chr(10))
            binWriter.Write(""""c)
            binWriter.Write(Valor)
            binWriter.Write(""""c)
            binWriter.Write(Chr(13))
            binWriter.Write(Chr(10))
            binWriter.Write(Chr(29)) 'Cuts the paper
            binWriter.Write("V"c)
            binWriter.Write("B"c)
            binWriter.Write(Chr(29))
            binWriter.Write("V"c)
            binWriter.Write("B"c)
            binWriter.Flush()
            binWriter.Close()
            fs.Close()
            retval = CloseHandle(hPort)
        ElseIf InStr(PrinterName.ToLower, "zebra") > 0 Then
            LPTPORT = "LPT1"
            hPort = CreateFile(LPTPORT, GENERIC_WRITE, 2, pFD, 3, 0, 0)
            outFile = New IntPtr(hPort)
            fs = New System.IO.FileStream(outFile, System.IO.FileAccess.Write, False)
            binWriter = New System.IO.StreamWriter(fs)

            binWriter.WriteLine(" ")
            binWriter.WriteLine("N")

            ' Every text line uses the same command prefix and moves 30 units further in the
            ' second coordinate: 0, 30, 60, 90, 120, 150, then 180 for the closing marker.
            binWriter.Write("A150,0,0,4,1,1,N,")
            binWriter.Write(""""c)
            binWriter.Write("-*-")
            binWriter.Write(""""c)
            binWriter.Write(Chr(13))
            binWriter.Write(Chr(10))

            binWriter.Write("A150,30,0,4,1,1,N,")
            binWriter.Write(""""c)
            binWriter.Write(NombrePersona)
            binWriter.Write(""""c)
            binWriter.Write(Chr(13))
            binWriter.Write(Chr(10))

            binWriter.Write("A150,60,0,4,1,1,N,")
            binWriter.Write(""""c)
            binWriter.Write(lblTurno.Text.Trim)
            binWriter.Write(""""c)
            binWriter.Write(Chr(13))
            binWriter.Write(Chr(10))


            binWriter.Write("A150,90,0,4,1,1,N,")
            binWriter.Write(""""c)
            binWriter.Write("Se ha Registrado: ")
            binWriter.Write(""""c)
            binWriter.Write(Chr(13))
            binWriter.Write(Chr(10))

            binWriter.Write("A150,120,0,4,1,1,N,")
            binWriter.Write(""""c)
            binWriter.Write(Variable)
            binWriter.Write(""""c)
            binWriter.Write(Chr(13))
            binWriter.Write(Chr(10))

            binWriter.Write("A150,150,0,4,1,1,N,")
            binWriter.Write(""""c)
            binWriter.Write(Valor)
            binWriter.Write(""""c)
            binWriter.Write(Chr(13))
            binWriter.Write(Chr(10))

            binWriter.Write("A150,180,0,4,1,1,N,")
            binWriter.Write(""""c)
            binWriter.Write("-*-")
            binWriter.Write(""""c)
            binWriter.Write(Chr(13))
            binWriter.Write(Chr(10))


            binWriter.WriteLine("P1")
            binWriter.Flush()
            binWriter.Close()
            fs.Close()
            retval = CloseHandle(hPort)

        ElseIf ((InStr(PrinterName.ToUpper, "SEWOO") > 0) Or (InStr(PrinterName.ToUpper, "VENDOR") > 0) Or (InStr(PrinterName.ToUpper, "XEROX PHASER 3117") > 0)) Then
            ' The page is drawn by PrintDocument1_Print, which reads the text from VariableAux and
            ' ValorAux, so both must be set before Print is called.
            Dim pd As New System.Drawing.Printing.PrintDocument()
            pd.PrinterSettings.PrinterName = PrinterName
            AddHandler pd.PrintPage, AddressOf PrintDocument1_Print

            If (pd.PrinterSettings.IsValid) Then

                pd.DocumentName = "BioSign"
                VariableAux = Variable
                ValorAux = Valor
                pd.Print()
            Else
                MessageBox.Show("Printer is not available.", "Program05", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If


        Else
            ' The name must exactly match an installed printer, as ValidaImpresora checks. Any
            ' exception from raw sending is swallowed, and NombrePersona is cleared only after a
            ' successful send.
            If ValidaImpresora(PrinterName) Then

                Try
                    Dim pd1 As PrintDialog
                    Dim TextoImprimir As String

                    pd1 = New PrintDialog()
                    TextoImprimir = NombrePersona & vbNewLine
                    TextoImprimir += lblTurno.Text & vbNewLine
                    TextoImprimir += "Se ha Registrado: " & vbNewLine
                    TextoImprimir += Variable & vbNewLine & Valor & vbNewLine & vbNewLine
                    TextoImprimir += Chr(29) + "VB" + Chr(0)
                    pd1.PrinterSettings = New PrinterSettings()
                    RawPrinterHelper.SendStringToPrinter(PrinterName, TextoImprimir)

                    NombrePersona = ""

                Catch objUnaException As Exception
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Draws four blocks down the page, starting at 3 points and moving 1.5 times the reduced font
    ''' height per block. If GetHeight returned 12, font_h is 10 and the blocks start at 3, 18, 33
    ''' and 48.
    ''' </summary>
    Private Sub PrintDocument1_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Construct the font you want to print with. 
        Dim printFont As New System.Drawing.Font("Microsoft Sans Serif", 10)

        Dim font_h As Integer
        Dim yPosIni As Integer = 8
        Dim pixy As Integer = 3

        ' Set the unit of measurement to points.
        e.Graphics.PageUnit = GraphicsUnit.Point

        ' Two points are taken off the font height so the lines sit a little tighter.
        font_h = printFont.GetHeight(e.Graphics) - 2
        e.Graphics.DrawString(NombrePersona, printFont, _
           Brushes.Black, yPosIni, pixy)

        pixy = pixy + (font_h * 0.5)
        pixy = pixy + font_h
        e.Graphics.DrawString(lblTurno.Text, printFont, _
           Brushes.Black, yPosIni, pixy)

        pixy = pixy + (font_h * 0.5)
        pixy = pixy + font_h
        e.Graphics.DrawString("Se ha Registrado:", printFont, _
          Brushes.Black, yPosIni, pixy)

        pixy = pixy + (font_h * 0.5)
        pixy = pixy + font_h
        e.Graphics.DrawString(VariableAux & vbNewLine & ValorAux & vbNewLine & vbNewLine, printFont, _
           Brushes.Black, yPosIni, pixy)
        pixy = pixy + (font_h * 0.5)
        pixy = pixy + font_h


        ' The shared values are cleared after drawing so a later print cannot reuse a previous
        ' marking's text, and HasMorePages False makes the ticket a single page.
        VariableAux = ""
        ValorAux = ""
        e.HasMorePages = False
        printFont.Dispose()
    End Sub

    ''' <summary>
    ''' Compares case-sensitively with every installed printer name and returns True if any matches;
    ''' the loop does not stop early, but the result is the same.
    ''' </summary>
    Public Function ValidaImpresora(ByVal Nombre As String) As Boolean
        Dim PrinterName As String
        Dim ImpresoraReturn As Boolean = False
        For Each PrinterName In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            If PrinterName.ToString = Nombre Then
                ImpresoraReturn = True
            End If

        Next
        Return ImpresoraReturn
    End Function

    ''' <summary>
    ''' Creates the flag-check timer on first use, then sets its interval from lapso_VerBandera and
    ''' starts it.
    ''' </summary>
    Private Function Activa_Ver_Flag()
        If IsNothing(TmrVerificaBandera) Then
            TmrVerificaBandera = New System.Timers.Timer
        End If
        TmrVerificaBandera.Enabled = True
        TmrVerificaBandera.Interval = lapso_VerBandera

        TmrVerificaBandera.Start()  'Iniciamos el temporizador
    End Function

    ''' <summary>
    ''' The close is cancelled unless Salir was set by an exit menu. During a system shutdown, which
    ''' WndProc flags, it is allowed and End ends the process at once.
    ''' </summary>
    Private Sub MxFr_Display_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        If SystemShutdown = False Then
            If Salir = False Then
                e.Cancel = True
            End If
        Else

            e.Cancel = False
            End
        End If
    End Sub

    Private Sub Ico_Actualizacion_Click(sender As Object, e As System.EventArgs)
        Main.oProcesos.frmActualizador.Show()
    End Sub
    ' Nueva sobrecarga de la funcion ProcesarMensajes()
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Manejo del Flag WM_QUERYENDSESSION
        If (m.Msg = WM_QUERYENDSESSION) Then
            ' The flag is set before the base handler runs, so the Closing handler that follows
            ' during shutdown already sees it.
            SystemShutdown = True
        End If
        MyBase.WndProc(m)
    End Sub

    ' Nueva propiedad que nos ayudara a saber el momento 
    ' en que esta siendo apagado o reiniciado el equipo
    Private Property SystemShutdown() As Boolean
        Get
            Return Me.m_SystemShutdown
        End Get
        Set(ByVal value As Boolean)
            m_SystemShutdown = value
        End Set
    End Property

    ''' <summary>
    ''' When the form is activated and frm_Marcaciones is still set, that window is disposed and
    ''' bMarcaActiva is reset. Any error here is ignored.
    ''' </summary>
    Private Sub MxFr_Display_Activated(sender As Object, e As System.EventArgs)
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
End Class
