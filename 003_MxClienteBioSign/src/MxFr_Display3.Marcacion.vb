' Runs the clock display's punch from identification to record. A reader event finds the person's
' template in memory, then in the database, and Bloque_Inicial loads that employee and starts the
' decision at the current time. AlgCompletos handles a day with no open record and AlgIncompleto
' completes the open one; both pick a slot with Marca_Cercana and either record it through
' Registrar_Marcacion or offer buttons that call it later. Those methods leave ProcesoActivo,
' Id_RegistroEvento and objPersonal set for Registrar_Marcacion, which writes through
' MxCl_RegEventos, queues the record on the background uploader and prints a ticket. Fin_Marcacion
' restarts TimerAccion, whose Elapsed clears the form and returns it to waiting.
Imports OleDb
Imports MxStdBioSign

''' <summary>
''' The punch of the clock display: the reader's events, the decision of the punch for the
''' employee identified (by finger or by key) and its record, messages, ticket and upload.
''' </summary>
Partial Public Class MxFr_Display3

    ''' <summary>
    ''' Ports: kernel32 (the native stand-in of stubs/native here).
    ''' </summary>
    Protected Declare Function CreateFile Lib "kernel32" Alias "CreateFileA" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByRef lpSecurityAttributes As SECURITY_ATTRIBUTES, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer
    Protected Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer

    ''' <summary>
    ''' "AC" while the punch makes a new record, "AI" while it completes the open record
    ''' Id_RegistroEvento.
    ''' </summary>
    Protected ProcesoActivo As String
    ''' <summary>
    ''' Set here only by AlgPresencia's presence branch, to "EE2".
    ''' </summary>
    Protected VarEstado As String
    ''' <summary>
    ''' The record Registrar_Marcacion updates in "AI" mode. AlgIncompleto takes it from the open
    ''' row, AlgCompletos and AlgPresencia reset it to 0, and after an "AC" insert
    ''' Registrar_Marcacion replaces it with the new id so the exit totals and the upload use that
    ''' record.
    ''' </summary>
    Protected Id_RegistroEvento As Long
    ''' <summary>
    ''' Set only at the end of Bloque_Inicial, after the decision has run.
    ''' </summary>
    Protected Id_PersonaMarca As Long
    ''' <summary>
    ''' The employee Bloque_Inicial loaded last; a button pressed later records for this person, so
    ''' it must stay set until the punch ends.
    ''' </summary>
    Protected objPersonal As MxCL_Personal
    ''' <summary>
    ''' Seconds the key mode lasts.
    ''' </summary>
    Protected Lapso_ActivoClave As Long = 30
    ''' <summary>
    ''' Minutes within which a punch repeats the one before it.
    ''' </summary>
    Private Const Minutos_Repeticion As Long = 5
    ''' <summary>
    ''' Indexed by slot, 0 entry to 3 exit, matching the Horarios_Marcacion values
    ''' Registrar_Marcacion uses as indexes. The same codes choose the screen message, the ticket
    ''' line and the buttons AlgCompletos offers.
    ''' </summary>
    Private Shared ReadOnly Codigos As String() = {"E", "SC", "EC", "S"}

#Region "Eventos"

    Private Sub MxFr_Display3_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Activa_Ver_Flag()
        oCaptura.InicializaCaptura()
        DisplayLectura()
        Muestrate()
    End Sub

    ''' <summary>
    ''' A finger on the reader: identified in memory, else in the database, the employee punches;
    ''' an unknown finger records nothing and says so. Ignored in key mode and while enrolling.
    ''' </summary>
    Private Sub oCaptura_Lectura() Handles oCaptura.Lectura
        If FlagMarcaRut OrElse enRolando Then Exit Sub
        Dim Lectura As PrilaVia.Definiciones_Generales.HuellaDigital = oCaptura.HuellaDigital
        Dim Persona As Long = 0
        Muestrate()
        pbPrimera.Image = Lectura.Imagen
        Timer_VentanaHuella.Start()
        ' The memory search runs only with a non-empty template and loaded Huellas; otherwise
        ' Persona stays 0 and the database search decides.
        If Lectura.Template.Size > 0 AndAlso Huellas IsNot Nothing Then Persona = Existe_Huella_MEM(Lectura.Template)
        Using Conexion As New OleDbConnection(strCon)
            Conexion.Open()
            ' The database is a fallback for a real template only, so an empty template ends
            ' straight away as "not recognised".
            If Persona = 0 AndAlso Lectura.Template.Size > 0 Then Persona = Existe_Huella_BD(Lectura.Template, Conexion)
            If Persona = 0 Then
                switch_Paneles(Panel_Activo.Panel_Mensaje)
                Retorna_MSG("NR")
                Fin_Marcacion()
            Else
                ' The fingerprint's use date is written before the punch is decided, so it is
                ' updated even when Bloque_Inicial then refuses the person.
                ActualizaFHUsoHUella(Persona, Conexion)
                Bloque_Inicial(Conexion, False, Persona)
            End If
        End Using
    End Sub

    Private Sub oCaptura_SensorActidado(ByVal Estado As Boolean) Handles oCaptura.SensorActidado
        ' The error icon shows exactly when the sensor reports it is not active.
        ni_Error.Visible = Not Estado
    End Sub

    Private Sub TimerHora_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerHora.Elapsed
        Actualizahoradisplay()
    End Sub

    ''' <summary>
    ''' The punch's message has been shown: the display goes back to waiting.
    ''' </summary>
    Private Sub TimerAccion_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerAccion.Elapsed
        Reinicio_Form()
        Apagate()
    End Sub

    Private Sub Timer_VentanaHuella_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer_VentanaHuella.Elapsed
        pbPrimera.Image = Nothing
    End Sub

    ''' <summary>
    ''' The tray shows when an update is waiting and while a sync runs.
    ''' </summary>
    Private Sub TmrVerificaBandera_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TmrVerificaBandera.Elapsed
        Ico_Actualizacion.Visible = Bandera_IcoActualizador2
        ' One icon covers the periodic sync and the per-punch upload, each with its own flag.
        Ico_Sincro.Visible = FlagSincronizando OrElse FlagMiniSincronizando
    End Sub

    Private Sub TimerControlClave_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerControlClave.Elapsed

        ' Counted in whole seconds on the real clock from FechaHoraActivado. With 30, a tick at 29
        ' s keeps key mode; the first tick at 30 s or later ends it.
        If DateDiff(DateInterval.Second, FechaHoraActivado, FechaHoraReal()) >= Lapso_ActivoClave Then
            Deshabilita_ModoClave()
            Apagate()
        End If

    End Sub

    ''' <summary>
    ''' Each button records its slot straight away, relying on ProcesoActivo, Id_RegistroEvento and
    ''' objPersonal left by the decision that showed the buttons.
    ''' </summary>
    Protected Sub btnEntrada_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEntrada.Click
        Registrar_Marcacion(Horarios_Marcacion.Marcacion_Entrada)
    End Sub

    Protected Sub BtnSalColacion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSalColacion.Click
        Registrar_Marcacion(Horarios_Marcacion.Marcacion_Salida_Colacion)
    End Sub

    Private Sub BtnEntColacion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnEntColacion.Click
        Registrar_Marcacion(Horarios_Marcacion.Marcacion_Entrada_Colacion)
    End Sub

    Private Sub BtnSalida_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSalida.Click
        Registrar_Marcacion(Horarios_Marcacion.Marcacion_Salida)
    End Sub

    Private Sub MxFr_Display_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Keys 1 to 4, on the top row or the keypad, press the matching button, but only while the
        ' button panel shows and that button is enabled, so a key cannot record a slot the
        ' decision did not offer.
        If ((e.KeyCode = Keys.NumPad1) Or (e.KeyCode = Keys.D1)) And btnEntrada.Enabled And PnlBtn.Visible Then
            btnEntrada_Click(sender, e)
        End If
        If ((e.KeyCode = Keys.NumPad2) Or (e.KeyCode = Keys.D2)) And BtnSalColacion.Enabled And PnlBtn.Visible Then
            BtnSalColacion_Click(sender, e)
        End If

        If ((e.KeyCode = Keys.NumPad3) Or (e.KeyCode = Keys.D3)) And BtnEntColacion.Enabled And PnlBtn.Visible Then
            BtnEntColacion_Click(sender, e)

        End If
        If ((e.KeyCode = Keys.NumPad4) Or (e.KeyCode = Keys.D4)) And BtnSalida.Enabled And PnlBtn.Visible Then
            BtnSalida_Click(sender, e)
        End If
    End Sub

    Protected Sub Desabilita_Habilita_Todo(ByVal Tipo As Boolean)

        ' False moves to the message panel; True shows the buttons and starts tmrIngreso.
        If Tipo = False Then
            Retorna_MSG("E")
            switch_Paneles(Panel_Activo.Panel_Mensaje)
        Else
            switch_Paneles(Panel_Activo.Panel_Botones)
            tmrIngreso.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Returns nothing. Both branches empty the message label, so any text must be set after the
    ''' switch. The message panel is moved to the buttons' location so the two share one place on
    ''' screen.
    ''' </summary>
    Protected Function switch_Paneles(ByVal Panel As Panel_Activo)
        Select Case Panel
            Case Panel_Activo.Panel_Botones
                Me.LblMensaje.Text = ""
                Me.PnlBtn.Visible = True
                Me.pnlMsg.Visible = False
            Case Panel_Activo.Panel_Mensaje
                Me.LblMensaje.Text = ""
                Me.pnlMsg.Visible = True
                Me.pnlMsg.Location = Me.PnlBtn.Location
                Me.PnlBtn.Visible = False
        End Select
    End Function
    ''' <summary>
    ''' Starts as True and turns False only on a gap, so a missing row counts as complete. With a
    ''' shift that has both lunch times, slot 3, 2 or 1 empty in both its punched and its real
    ''' column makes it incomplete. A shift without lunch checks the entry only. Without a shift: no
    ''' entry, or one lunch punch without the other.
    ''' </summary>
    Protected Function es_completo(ByVal Id_Registro As Long, ByRef objConeccion As OleDb.OleDbConnection) As Boolean
        Dim adapRegEvento As OleDb.OleDbDataAdapter
        Dim dtbRegEvento As DataTable = New DataTable
        Dim sql As String
        es_completo = True

        sql = "Select * From MX13_REG_EVENTO  Where MX13_ID=? "
        adapRegEvento = New OleDb.OleDbDataAdapter(sql, objConeccion)
        adapRegEvento.SelectCommand.Parameters.Add("MX13_ID", Id_Registro)
        adapRegEvento.MissingSchemaAction = MissingSchemaAction.AddWithKey
        adapRegEvento.Fill(dtbRegEvento)
        adapRegEvento.Dispose()
        adapRegEvento = Nothing

        If dtbRegEvento.Rows.Count > 0 Then
            If Not IsDBNull(dtbRegEvento.Rows(0)("MX10_ASIGTURNO")) Then
                If Not IsDBNull(dtbRegEvento.Rows(0)("MX13_FH3_TURNO")) And Not IsDBNull(dtbRegEvento.Rows(0)("MX13_FH2_TURNO")) Then
                    If IsDBNull(dtbRegEvento.Rows(0)("MX13_FH3")) And IsDBNull(dtbRegEvento.Rows(0)("MX13_FH3_REAL")) Then
                        es_completo = False
                    ElseIf IsDBNull(dtbRegEvento.Rows(0)("MX13_FH2")) And IsDBNull(dtbRegEvento.Rows(0)("MX13_FH2_REAL")) Then
                        es_completo = False
                    ElseIf IsDBNull(dtbRegEvento.Rows(0)("MX13_FH1")) And IsDBNull(dtbRegEvento.Rows(0)("MX13_FH1_REAL")) Then
                        es_completo = False
                    End If
                ElseIf IsDBNull(dtbRegEvento.Rows(0)("MX13_FH1")) And IsDBNull(dtbRegEvento.Rows(0)("MX13_FH1_REAL")) Then
                    es_completo = False
                End If
            Else
                If IsDBNull(dtbRegEvento.Rows(0)("MX13_FH1")) Then
                    es_completo = False
                ElseIf Not IsDBNull(dtbRegEvento.Rows(0)("MX13_FH2")) And IsDBNull(dtbRegEvento.Rows(0)("MX13_FH3")) Then
                    es_completo = False
                ElseIf IsDBNull(dtbRegEvento.Rows(0)("MX13_FH2")) And Not IsDBNull(dtbRegEvento.Rows(0)("MX13_FH3")) Then
                    es_completo = False
                Else
                    es_completo = True
                End If
            End If
        End If

        dtbRegEvento = Nothing

    End Function

    ''' <summary>
    ''' Records a presence instead of a slot. The new record carries the same time in all eight
    ''' punch columns, is marked complete with presence 1, and is queued for upload.
    ''' Id_RegistroEvento is then cleared, so no later button press can update it.
    ''' </summary>
    Protected Sub AlgPresencia(ByVal ObjEmpleado As MxCL_Personal, ByVal FechaHora As DateTime, ByRef cnbase As OleDb.OleDbConnection)
        Dim FT As Double = 0
        Dim ObjCnfAplic As New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
        Id_RegistroEvento = 0
        ProcesoActivo = "AC"

        If TA = 0 Then
            ' With TA at 0 and P4 "NO", the punch goes in as an unassigned event through
            ' objEvento.
            If UCase(RegAsig) = "NO" Then
                objEvento.Fecha_Server = Mx_Def_Generales.FechaHoraReal
                objEvento.FechaHoraServer = Mx_Def_Generales.FechaHoraServer
                objEvento.agregar_Registro(0, ObjEmpleado.IdPersonal, ObjEmpleado.idEmpresa, ObjEmpleado.idSucursal, ObjCnfAplic.IDCliente, FechaHora, ObjConfXML.IDPunto, "", 0)
                ' The value Identity returns on the same connection is used as the id of the row
                ' just inserted and queued. The field is zeroed straight after.
                Id_RegistroEvento = Mx_Def_Generales.Identity(cnbase, Nothing)
                Mx_Def_Generales.objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
                Id_RegistroEvento = 0

                Retorna_MSG("D2")

                Fin_Marcacion()

            Else
                VarEstado = "EE2"
                Me.lblTurno.Text = "Usted no tiene registro"

                Me.lblPersona.Text = ObjEmpleado.Nombre & " " & ObjEmpleado.APaterno & " " & ObjEmpleado.AMaterno

                Me.lblHora.Text = FechaHora

                ' This branch writes on its own connection, opened here and closed once the id is
                ' read.
                Dim cnbase2 As New OleDb.OleDbConnection

                cnbase2.ConnectionString = Mx_Def_Generales.strCon
                cnbase2.Open()

                Dim ObjEvent As New MxCl_RegEventos(cnbase2)
                ObjEvent.Agregar_RegEventos(Id_RegistroEvento, ObjEmpleado.IdCliente, 0, ObjEmpleado.idSucursal, ObjEmpleado.idEmpresa, 0, ObjEmpleado.IdPersonal, FechasHoras, FechasHoras, FechasHoras, FechasHoras, FechasHoras, FechasHoras, FechasHoras, FechasHoras, Nothing, Nothing, Nothing, Nothing, 0, 0, 0, 0, 1, "", -1, "", ObjConfXML.IDPunto, Nothing, 0, 1, "")
                Id_RegistroEvento = Mx_Def_Generales.Identity(cnbase2, Nothing)
                Mx_Def_Generales.objSinUnico.Agregar_RegaCola(Id_RegistroEvento)

                cnbase2.Close()

                Id_RegistroEvento = 0

                Retorna_MSG("EE2")

                Imprimir(MSG_Impresora("EE2"), FechasHoras)
                Fin_Marcacion()

            End If
        Else
            Desabilita_Habilita_Todo(False)
            Me.lblTurno.Text = "Tiene Asignado " & objturno.Nombre
            Me.lblPersona.Text = ObjEmpleado.Nombre & " " & ObjEmpleado.APaterno & " " & ObjEmpleado.AMaterno
            Me.lblHora.Text = FechaHora

            Dim objRegevento As New MxCl_RegEventos(cnbase)

            objRegevento.Fecha_Server = Mx_Def_Generales.FechaHoraReal
            objRegevento.FechaHoraServer = Mx_Def_Generales.FechaHoraServer

            Dim Fh1, Fh2, Fh3, Fh4

            ' Slots the shift lacks stay Nothing, so on insert their shift columns are left empty
            ' rather than given a date.
            If objAsigna.mx10_FH1 = Nothing Then
                Fh1 = Nothing
            Else
                Fh1 = CDate(objAsigna.mx10_FH1)
            End If

            If objAsigna.mx10_FH2 = Nothing Then
                Fh2 = Nothing
            Else
                Fh2 = CDate(objAsigna.mx10_FH2)
            End If

            If objAsigna.mx10_FH3 = Nothing Then
                Fh3 = Nothing
            Else
                Fh3 = CDate(objAsigna.mx10_FH3)
            End If

            If objAsigna.mx10_FH4 = Nothing Then
                Fh4 = Nothing
            Else
                Fh4 = CDate(objAsigna.mx10_FH4)
            End If


            ' Shift times come from the current assignment, and the person id from the assignment
            ' (MX01_Id), not from ObjEmpleado.
            objRegevento.Agregar_RegEventos(0, objAsigna.MX00_IDCLIENTE, objAsigna.MX04_ID, ObjEmpleado.idSucursal, ObjEmpleado.idEmpresa, objAsigna.mx10_ID, objAsigna.MX01_Id, FechaHora, FechaHora, FechaHora, FechaHora, FechaHora, FechaHora, FechaHora, FechaHora, Fh1, Fh2, Fh3, Fh4, 0, 0, 0, 0, 1, "", -1, "", ObjConfXML.IDPunto, Nothing, 0, 1, "")

            Id_RegistroEvento = Mx_Def_Generales.Identity(cnbase, Nothing)

            Mx_Def_Generales.objSinUnico.Agregar_RegaCola(Id_RegistroEvento)

            Id_RegistroEvento = 0

            Retorna_MSG("EE2")

            Imprimir(MSG_Impresora("EE2"), FechasHoras)
            Fin_Marcacion()
        End If

    End Sub

#End Region

#Region "Marcación"

    ''' <summary>
    ''' The punch of the employee identified, by finger or by key (PorClave): loaded from the
    ''' point's database, shown, and his punch decided at the current time.
    ''' </summary>
    Protected Sub Bloque_Inicial(ByRef cnbase As OleDbConnection, ByVal PorClave As Boolean, ByVal IdPersona As Long)
        ' Stops the previous punch's countdown, so its reset cannot clear the window while this
        ' person is being handled.
        ApagaTimerAccion()
        pnlHuella.Visible = False
        objPersonal = New MxCL_Personal(IdPersona, cnbase)
        ' IdPersonal 0 after loading is treated like an unknown finger: same message, nothing
        ' recorded.
        If objPersonal.IdPersonal = 0 Then
            switch_Paneles(Panel_Activo.Panel_Mensaje)
            Retorna_MSG("NR")
            Fin_Marcacion()
            Exit Sub
        End If
        NombrePersona = Trim(objPersonal.Nombre & " " & objPersonal.APaterno & " " & objPersonal.AMaterno)
        Me.lblPersona.Text = NombrePersona
        EscribirLogAux(DirLog, "Marcacion " & If(PorClave, "por clave", "por huella") & " de la persona " & IdPersona, 1)
        ' The time is read once here, and the whole decision uses the moment of identification.
        Ejecucion_Algoritmos(objPersonal, FechaHoraReal(), cnbase)
        Id_PersonaMarca = IdPersona
    End Sub

    ''' <summary>
    ''' No record open today. Without a shift the punch is kept as an unassigned event when P4 is
    ''' "NO", and refused otherwise. With a shift it is the slot whose shift time is nearest: an
    ''' entry is recorded at once, a later slot offers its button and those of the slots before.
    ''' </summary>
    Protected Sub AlgCompletos(ByVal ObjEmpleado As MxCL_Personal, ByVal FechaHora As Date, ByRef cnbase As OleDbConnection)
        ' Both are reset so a record left open by an earlier person can't be updated by a
        ' new-record punch.
        ProcesoActivo = "AC"
        Id_RegistroEvento = 0
        If TA = 0 Then
            Me.lblTurno.Text = "Usted no tiene registro"
            switch_Paneles(Panel_Activo.Panel_Mensaje)
            If UCase(RegAsig) = "NO" Then
                ' This path stamps the punch time as FECHAACTUALIZACION, where AlgPresencia uses
                ' the current real time.
                objEvento.Fecha_Server = FechaHora
                objEvento.FechaHoraServer = Mx_Def_Generales.FechaHoraServer
                objEvento.agregar_Registro(0, ObjEmpleado.IdPersonal, ObjEmpleado.idEmpresa, ObjEmpleado.idSucursal, ObjEmpleado.IdCliente, FechaHora, ObjConfXML.IDPunto, "", 0)
                ' The new row's id is queued so the unassigned event goes up right away.
                Mx_Def_Generales.objSinUnico.Agregar_RegaCola(Mx_Def_Generales.Identity(cnbase))
                Retorna_MSG("D2")
            Else
                Retorna_MSG("SR")
            End If
            Fin_Marcacion()
            Exit Sub
        End If
        Me.lblTurno.Text = "Tiene Asignado " & objturno.Nombre
        ' Slot order 0 to 3 matches Codigos and the record's FH1 to FH4.
        Dim Turnos As Object() = {objAsigna.mx10_FH1, objAsigna.mx10_FH2, objAsigna.mx10_FH3, objAsigna.mx10_FH4}
        ' Starting from the entry lets every slot the shift has compete.
        Dim Marca As Integer = Marca_Cercana(Turnos, FechaHora, Horarios_Marcacion.Marcacion_Entrada)
        If Marca = Horarios_Marcacion.Marcacion_Entrada Then
            Registrar_Marcacion(Marca)
        Else
            Dim Botones As New Collection
            ' Offers the code of each slot up to the chosen one that the shift has. For a shift
            ' without lunch whose nearest slot is the exit (3), this gives E and S. The timer is
            ' then stopped so the buttons stay until one is pressed.
            For i As Integer = 0 To Marca
                If Turnos(i) IsNot Nothing Then Botones.Add(Codigos(i))
            Next
            Botonera(Botones)
            ApagaTimerAccion()
        End If
    End Sub

    ''' <summary>
    ''' The open record of today (first row of Tabla) takes the slot, from Desde on, whose shift
    ''' time is nearest (the next empty one when it has no shift times). A slot already punched is
    ''' a repeat: after Minutos_Repeticion the empty later slots are offered, before that nothing
    ''' is recorded. A punch too soon after the previous slot is refused, a broken sequence offers
    ''' the buttons, and otherwise the slot is recorded.
    ''' </summary>
    Protected Sub AlgIncompleto(ByVal ObjEmpleado As MxCL_Personal, ByVal FechaHora As Date, ByRef cnbase As OleDbConnection, ByVal Tabla As DataTable, ByVal objReg As MxCl_RegEventos, ByVal Desde As Integer)
        ProcesoActivo = "AI"
        Dim Fila As DataRow = Tabla.Rows(0)
        ' From here on, Registrar_Marcacion updates this row instead of inserting one.
        Id_RegistroEvento = CLng(Fila("MX13_ID"))
        Me.lblTurno.Text = If(TA = 0, "Usted no tiene registro", "Tiene Asignado " & objturno.Nombre)
        Dim Turnos(3) As Object
        For i As Integer = 0 To 3
            ' The shift times come from the record itself, not from the current assignment, so a
            ' changed assignment doesn't move a day already begun.
            If Not IsDBNull(Fila("MX13_FH" & (i + 1) & "_TURNO")) Then Turnos(i) = Fila("MX13_FH" & (i + 1) & "_TURNO")
        Next
        Dim Marca As Integer
        If Turnos.All(Function(t) t Is Nothing) Then
            ' Without shift times the slot follows the last one punched: "" gives 0, "mx13_fh1"
            ' gives 1, up to "mx13_fh4", which gives 4 and is capped to 3. For example, after
            ' lunch out (mx13_fh2) the slot is 2, lunch in.
            Marca = Math.Min(3, Array.IndexOf({"", "mx13_fh1", "mx13_fh2", "mx13_fh3", "mx13_fh4"}, ultima_Marcacion(Tabla)))
        Else
            Marca = Marca_Cercana(Turnos, FechaHora, Desde)
        End If
        ' Slot index 0 to 3 maps to column MX13_FH1 to MX13_FH4.
        Dim Columna As String = "MX13_FH" & (Marca + 1)
        ' Any False from asegurar_Marcacion ends the punch with the repeat message.
        If Not IsDBNull(Fila(Columna)) Then
            If Not asegurar_Marcacion(Fila, FechaHora, Minutos_Repeticion, Marca) Then Marcacion_Repetida()
        ElseIf Not esta_dentro_marcacion(Fila, Columna, FechaHora, Minutos_Repeticion) Then
            Marcacion_Repetida()
        ElseIf Not proceso_decisionSecuencia(Fila, Columna) Then
            Registrar_Marcacion(Marca)
        End If
    End Sub

    Private Sub Marcacion_Repetida()
        switch_Paneles(Panel_Activo.Panel_Mensaje)
        Retorna_MSG("MR")
        Fin_Marcacion()
    End Sub

    ''' <summary>
    ''' The slot, from Desde on, whose shift time (Nothing for a slot the shift lacks) is nearest
    ''' to FechaHora.
    ''' </summary>
    Private Function Marca_Cercana(ByVal Turnos As Object(), ByVal FechaHora As Date, ByVal Desde As Integer) As Integer
        ' Skips the leading slots the shift lacks, but stops at 3 even when slot 3 is empty too.
        Dim Marca As Integer = Desde
        While Marca < 3 AndAlso Turnos(Marca) Is Nothing
            Marca += 1
        End While
        ' Steps forward one present slot at a time and moves on only while marcacion_Cercana
        ' answers Marcacion_Superior; the first other answer stops it. For example, with all four
        ' times set, a Superior answer for slots 0 and 1 followed by any other answer for slots 1
        ' and 2 returns 1.
        For Siguiente As Integer = Marca + 1 To 3
            If Turnos(Siguiente) Is Nothing Then Continue For
            If marcacion_Cercana(CStr(Turnos(Marca)), CStr(Turnos(Siguiente)), CStr(FechaHora)) <> Decision_Marca.Marcacion_Superior Then Exit For
            Marca = Siguiente
        Next
        Return Marca
    End Function

    ''' <summary>
    ''' Records the punch of the slot Marca at FechasHoras: a new record ("AC") or the open one
    ''' ("AI"), with the shift's times; an exit also gets its totals. Then the message, the
    ''' ticket and the upload of the record.
    ''' </summary>
    Protected Sub Registrar_Marcacion(ByVal Marca As Horarios_Marcacion)
        ' Opened outside the Try and closed after it, so the connection is closed whether the
        ' write worked or not.
        Dim cnbase As New OleDbConnection(strCon)
        cnbase.Open()
        ApagaTimerAccion()
        switch_Paneles(Panel_Activo.Panel_Mensaje)
        Try
            Dim Turnos As Object() = {objAsigna.mx10_FH1, objAsigna.mx10_FH2, objAsigna.mx10_FH3, objAsigna.mx10_FH4}
            Dim Marcas(3) As Object
            ' Only the punched slot gets a time. For example, Marca 1 gives {Nothing, time,
            ' Nothing, Nothing}. On an update, Nothing leaves the other columns as they are; on an
            ' insert they stay empty.
            Marcas(Marca) = FechasHoras
            ' 1 only for an exit on an open record that es_completo finds without gaps; an exit on
            ' a new record gets 0. On an update, 0 leaves the column as it is, so an earlier mark
            ' is never cleared.
            Dim Completo As Integer = If(Marca = Horarios_Marcacion.Marcacion_Salida AndAlso ProcesoActivo = "AI" AndAlso es_completo(Id_RegistroEvento, cnbase), 1, 0)
            ' FechasHoras becomes FECHAACTUALIZACION, the value the full upload compares with
            ' MX02_FHSUBIDA.
            Dim Registro As New MxCl_RegEventos(cnbase) With {.Fecha_Server = FechasHoras, .FechaHoraServer = Mx_Def_Generales.FechaHoraServer}
            If ProcesoActivo = "AC" Then
                ' The client comes from the assignment, or from the point's configuration when the
                ' assignment has none (0).
                Registro.Agregar_RegEventos(0, If(objAsigna.MX00_IDCLIENTE = 0, ObjConfXML.IDCliente, objAsigna.MX00_IDCLIENTE), objAsigna.MX04_ID, objPersonal.idSucursal, objPersonal.idEmpresa, objAsigna.mx10_ID, objPersonal.IdPersonal,
                                            Marcas(0), Marcas(1), Marcas(2), Marcas(3), Marcas(0), Marcas(1), Marcas(2), Marcas(3), Turnos(0), Turnos(1), Turnos(2), Turnos(3), 0, 0, 0, 0, Completo, "", -1, "", ObjConfXML.IDPunto, Nothing, 0, 0, "")
                Id_RegistroEvento = CLng(Mx_Def_Generales.Identity(cnbase))
            Else
                ' On an update, the 0s for client, branch, company, person and point leave those
                ' columns unchanged, so only the slot, the shift and the complete mark change.
                Registro.Agregar_RegEventos(Id_RegistroEvento, 0, objAsigna.MX04_ID, 0, 0, objAsigna.mx10_ID, 0,
                                            Marcas(0), Marcas(1), Marcas(2), Marcas(3), Marcas(0), Marcas(1), Marcas(2), Marcas(3), Turnos(0), Turnos(1), Turnos(2), Turnos(3), 0, 0, 0, 0, Completo, "", -1, "", 0, Nothing, 0, 0, "")
            End If
            ' Totals are computed after the write, on the same record id, so they see the exit
            ' just stored.
            If Marca = Horarios_Marcacion.Marcacion_Salida Then MxFc_Calculos.calculos_Registros(Id_RegistroEvento, objPersonal.idEmpresa, objPersonal.IdPersonal, cnbase)
            ' Queued after all writes, so the upload sends the record in its final state.
            Mx_Def_Generales.objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
            EscribirLogAux(DirLog, "ID Persona : " & objPersonal.IdPersonal & ", marcacion " & Codigos(Marca) & ": " & FechasHoras.ToString, 1)
            Retorna_MSG(Codigos(Marca))
            Imprimir(MSG_Impresora(Codigos(Marca)), FechasHoras)
        Catch ex As Exception
            EscribirLogAux(DirLog, "Error al registrar la marcacion: " & ex.Message, 1)
            ' An error at any step logs and shows "CL"; the steps after it, including the queueing
            ' and the ticket, do not run.
            Retorna_MSG("CL")
        End Try
        cnbase.Close()
        Fin_Marcacion()
        ' Key mode ends after each punch, so the next person must identify again.
        If Mx_Def_Generales.FlagMarcaRut Then Deshabilita_ModoClave()
    End Sub

    ''' <summary>
    ''' Shows the message of a code; "ST" is the waiting state, with the fingerprint window.
    ''' </summary>
    Protected Sub Retorna_MSG(ByVal Codigo As String)
        Dim Texto As String
        Select Case Codigo
            Case "E" : Texto = "Entrada registrada"
            Case "SC" : Texto = "Salida a colación registrada"
            Case "EC" : Texto = "Entrada de colación registrada"
            Case "S" : Texto = "Salida registrada"
            Case "EE2" : Texto = "Presencia registrada"
            Case "D2" : Texto = "Marcación registrada sin turno asignado"
            Case "SR" : Texto = "No tiene turno asignado. La marcación no fue registrada."
            Case "MR" : Texto = "Su marcación ya fue registrada"
            Case "NR" : Texto = "Huella no reconocida, intente nuevamente"
            Case "CL" : Texto = "No se pudo registrar la marcación, intente nuevamente"
            Case Else : Texto = ""
        End Select
        ' The fingerprint panel shows only for "ST", the waiting state.
        Me.pnlHuella.Visible = (Codigo = "ST")
        Me.LblMensaje.Text = Texto
    End Sub

    ''' <summary>
    ''' The ticket's line for a punch code.
    ''' </summary>
    Protected Function MSG_Impresora(ByVal Codigo As String) As String
        Select Case Codigo
            Case "E" : Return "ENTRADA"
            Case "SC" : Return "SALIDA A COLACION"
            Case "EC" : Return "ENTRADA DE COLACION"
            Case "S" : Return "SALIDA"
            Case "EE2" : Return "PRESENCIA"
            ' Codes without a ticket line are printed as they are.
            Case Else : Return Codigo
        End Select
    End Function

    ''' <summary>
    ''' The punch is over: its message stays until TimerAccion ends it.
    ''' </summary>
    Protected Sub Fin_Marcacion()
        ' Stopping before starting restarts the countdown, so each new message gets the full
        ' interval before the reset.
        TimerAccion.Stop()
        TimerAccion.Start()
    End Sub

    Protected Sub ApagaTimerAccion()
        TimerAccion.Stop()
    End Sub

    Protected Sub ApagarTimerBandera()
        TmrVerificaBandera.Stop()
    End Sub

    ''' <summary>
    ''' Clears the last punch from the window: names, buttons and message.
    ''' </summary>
    Protected Sub Reinicio_Form()
        Me.lblTurno.Text = ""
        Me.lblPersona.Text = ""
        ' An empty collection takes away every punch button.
        Botonera(New Collection)
        DisplayLectura()
    End Sub

#End Region

End Class
