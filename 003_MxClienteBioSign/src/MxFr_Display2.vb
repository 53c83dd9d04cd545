' Records a person's time marks against an assigned shift and keeps the on-screen state in step
' with each mark. AlgPresencia handles the first mark after identification. It writes a new event
' row, or an unassigned-event record, reads back its ID and queues that ID through objSinUnico.
' The break-return and exit handlers later write further rows through MxCl_RegEventos over an
' OleDb connection, with ProcesoActivo choosing between a new row and the row in
' Id_RegistroEvento. es_completo inspects the stored row to decide whether the exit also runs
' calculos_Registros. switch_Paneles alternates between the button panel and the message panel,
' and keys 1 to 4 only act while the button panel is showing.
#Region " Librerias "

Option Explicit On 

Imports MxStdBioSign
Imports System.Math
Imports System.Threading

#End Region

Partial Public Class MxFr_Display2
    Inherits MxFr_Display3

#Region " Windows Form Designer generated code "


    ''' <summary>
    ''' The four buttons map to keys 1 to 4 in MxFr_Display_KeyDown. A key only acts while its
    ''' button is enabled and PnlBtn is visible.
    ''' </summary>
    Friend WithEvents btnEntrada As System.Windows.Forms.Button
    Friend WithEvents BtnSalColacion As System.Windows.Forms.Button
    Friend WithEvents BtnEntColacion As System.Windows.Forms.Button
    Friend WithEvents BtnSalida As System.Windows.Forms.Button
    ''' <summary>
    ''' tmrIngreso is switched on whenever the button panel is brought back, by
    ''' Desabilita_Habilita_Todo(True) or by DesabilitaColacion.
    ''' </summary>
    Friend WithEvents tmrIngreso As System.Windows.Forms.Timer
    Friend WithEvents LblMensaje As System.Windows.Forms.Label
    ''' <summary>
    ''' switch_Paneles shows only one of PnlBtn and pnlMsg at a time. It moves pnlMsg onto PnlBtn's
    ''' location, so the message appears where the buttons were.
    ''' </summary>
    Friend WithEvents PnlBtn As System.Windows.Forms.Panel
    Friend WithEvents pnlMsg As System.Windows.Forms.Panel
    ''' <summary>
    ''' AlgPresencia fills lblHora, lblPersona and lblTurno with the mark time, the full name and a
    ''' shift text before it writes the mark.
    ''' </summary>
    Friend WithEvents lblHora As System.Windows.Forms.Label
    Friend WithEvents lblPersona As System.Windows.Forms.Label
    Friend WithEvents lblTurno As System.Windows.Forms.Label


#End Region

#Region "Variables Globales"

    Dim objEvento As MxCl_EvntNoAsign
    Dim objAsigna As MxCl_AsignacionTurnos
    Dim objPersonal As MxCL_Personal
    Dim objturno As MxCl_Turno
    Dim ObjConfXML As MxCL_ConfXML
    ''' <summary>
    ''' The capture object is ended and released in ptbApagate_Click. Nothing else in this form sets
    ''' it back.
    ''' </summary>
    Private WithEvents oCaptura As PrilaVia.Capturadora

    ''' <summary>
    ''' AlgPresencia compares RegAsig case-insensitively with "NO", and only when TA is 0.
    ''' </summary>
    Dim RegAsig As String
    ''' <summary>
    ''' "AC" makes the handlers insert a new row with record ID 0. "AI" makes them reuse
    ''' Id_RegistroEvento, pass zeros for client, branch, company and person, and queue that ID.
    ''' With any other value nothing is written, but the success message and printout still run.
    ''' </summary>
    Dim ProcesoActivo As String
    Dim VarEstado As String
    ''' <summary>
    ''' FechasHoras is the mark time. The handlers store it in the event's time slots and in
    ''' rEvento.Fecha_Server, and pass it to Imprimir.
    ''' </summary>
    Dim FechasHoras As DateTime
    Dim IdPersona As Double
    ''' <summary>
    ''' AlgPresencia uses TA only to branch: 0 takes the unassigned paths, and any other value uses
    ''' objAsigna and objturno.
    ''' </summary>
    Dim TA As Double
    ''' <summary>
    ''' AlgPresencia leaves this at 0 on each normal path, after reading a new row's ID only to
    ''' queue it. The "AI" handlers read it as the row to update.
    ''' </summary>
    Dim Id_RegistroEvento As Long
    ''' <summary>
    ''' Set with CLng from the Double IdPersona after each write. A fractional value is rounded to
    ''' the nearest whole number, with ties going to the even one.
    ''' </summary>
    Dim Id_PersonaMarca As Long

#End Region

#Region "COLACION"

    ''' <summary>
    ''' Stores a break-return mark for the current person (key 3). Success ends in message "EC" and
    ''' a printout, and any exception ends in "CL". Fin_Marcacion runs in both cases.
    ''' </summary>
    Private Sub BtnEntColacion_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Here this local config object is used only to write the log lines.
        Dim ObjConfLocal As New MxCL_ConfXML(FileConf)

        ' The connection is opened before the Try. Both the success path and the Catch close it.
        Dim CnBase As New OleDb.OleDbConnection
        CnBase.ConnectionString = strCon
        CnBase.Open()

        ' OBJETOS QUE USARAN LA BD
        Dim rEvento As New MxCl_RegEventos(CnBase)

        ApagaTimerAccion()

        ' The button panel is hidden before the write. Because KeyDown checks PnlBtn.Visible,
        ' further digit keys are ignored while this mark is stored.
        switch_Paneles(Panel_Activo.Panel_Mensaje)

        ' INGRESA LA ENTRADA NORMAL !!
        Dim TH1, TH2, TH3, TH4 As Object
        Try
            ' A shift hour that equals Nothing (its type's default) is passed on as Nothing; any
            ' other value goes through CDate. An unconvertible value throws, and the Catch turns
            ' that into "CL".
            If objAsigna.mx10_FH1 = Nothing Then TH1 = Nothing Else TH1 = CDate(objAsigna.mx10_FH1)
            If objAsigna.mx10_FH2 = Nothing Then TH2 = Nothing Else TH2 = CDate(objAsigna.mx10_FH2)
            If objAsigna.mx10_FH3 = Nothing Then TH3 = Nothing Else TH3 = CDate(objAsigna.mx10_FH3)
            If objAsigna.mx10_FH4 = Nothing Then TH4 = Nothing Else TH4 = CDate(objAsigna.mx10_FH4)

            ' The server date on the event is the mark time itself. FechaHoraServer is copied over
            ' unchanged.
            rEvento.Fecha_Server = FechasHoras
            rEvento.FechaHoraServer = FechaHoraServer

            ' INGRESA LA ENTRADA ACTUAL !!

            Select Case ProcesoActivo

                ' This inserts a new row (ID 0), with the mark time in the 10th and 14th value
                ' slots. IIf evaluates both arms, so ExtraerValoresXML reads FileConf even when
                ' objAsigna already has a client ID. The person falls back to
                ' objPersonal.IdPersonal the same way.
                Case "AC" ' INGRESA UNA ENTRADA SIN ASIGNACION !!

                    rEvento.Agregar_RegEventos(0, _
                                                IIf(objAsigna.MX00_IDCLIENTE = Nothing, ObjConfXML.ExtraerValoresXML(FileConf, "IDCLIENTE"), objAsigna.MX00_IDCLIENTE), _
                                                objAsigna.MX04_ID, _
                                                objPersonal.idSucursal, _
                                                objPersonal.idEmpresa, _
                                                objAsigna.mx10_ID, _
                                                IIf(objAsigna.MX01_Id = Nothing, objPersonal.IdPersonal, objAsigna.MX01_Id), _
                                                Nothing, _
                                                Nothing, _
                                                FechasHoras, _
                                                Nothing, _
                                                Nothing, _
                                                Nothing, _
                                                FechasHoras, _
                                                Nothing, _
                                                TH1, _
                                                TH2, _
                                                TH3, _
                                                TH4, _
                                                0, _
                                                0, _
                                                0, _
                                                0, _
                                                -1, _
                                                "", _
                                                -1, _
                                                "", _
                                                ObjConfXML.IDPunto, _
                                                Nothing, _
                                                Nothing, _
                                                Nothing, _
                                               "")

                    Id_PersonaMarca = CLng(IdPersona)

                    ' Each mark writes three log lines: a separator, the person ID and the mark
                    ' time.
                    ObjConfLocal.EscribirLog(DirLog, "-", 1)
                    ObjConfLocal.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                    ObjConfLocal.EscribirLog(DirLog, "Marcacion de Entrada Colacion: " & FechasHoras.ToString, 1)

                ' This updates the existing row Id_RegistroEvento. The client, branch, company,
                ' person and point slots are passed as 0, so only the time and shift slots carry
                ' data.
                Case "AI"

                    rEvento.Agregar_RegEventos(Id_RegistroEvento, _
                                                0, _
                                                objAsigna.MX04_ID, _
                                                0, _
                                                0, _
                                                objAsigna.mx10_ID, _
                                                0, _
                                                Nothing, _
                                                Nothing, _
                                                FechasHoras, _
                                                Nothing, _
                                                Nothing, _
                                                Nothing, _
                                                FechasHoras, _
                                                Nothing, _
                                                TH1, _
                                                TH2, _
                                                TH3, _
                                                TH4, _
                                                0, _
                                                0, _
                                                0, _
                                                0, _
                                                -1, _
                                                "", _
                                                -1, _
                                                "", _
                                                0, _
                                                Nothing, _
                                                Nothing, _
                                                Nothing, _
                                               "")

                    ' Only the "AI" path queues the record ID here. The "AC" path of this handler
                    ' queues nothing.
                    objSinUnico.Agregar_RegaCola(Id_RegistroEvento)

                    Id_PersonaMarca = CLng(IdPersona)

                    ObjConfLocal.EscribirLog(DirLog, "-", 1)
                    ObjConfLocal.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                    ObjConfLocal.EscribirLog(DirLog, "Marcacion de Entrada Colacion: " & FechasHoras.ToString, 1)

            End Select

            rEvento = Nothing
            
            ' The message and printout are reached only when the write raised no exception. The
            ' Catch shows "CL" instead and prints nothing.
            Retorna_MSG("EC")
            Imprimir(MSG_Impresora("EC"), FechasHoras)

            CnBase.Close()

        Catch ex As Exception

            Retorna_MSG("CL")
            CnBase.Close()

        End Try
        
        ' Fin_Marcacion and leaving key mode run after both success and failure, so the form is
        ' always returned to its idle flow.
        Fin_Marcacion()
        
        If FlagMarcaRut = True Then
            Deshabilita_ModoClave()
        End If

        ObjConfLocal = Nothing

    End Sub

    ''' <summary>
    ''' Stores an exit mark (key 4), following the same connection, panel and message flow as the
    ''' break return. Here the mark time goes into the 11th and 15th slots instead of the 10th and
    ''' 14th. es_completo is evaluated before the write, so it reflects the row as it was before
    ''' this exit.
    ''' </summary>
    Private Sub BtnSalida_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim ObjConfLocal As New MxCL_ConfXML(FileConf)

        Dim CnBase As New OleDb.OleDbConnection
        CnBase.ConnectionString = strCon
        CnBase.Open()

        ' OBJETOS QUE USARAN LA BD
        Dim rEvento As New MxCl_RegEventos(CnBase)

        ApagaTimerAccion()

        switch_Paneles(Panel_Activo.Panel_Mensaje)

        ' INGRESA LA SALIDA NORMAL !!
        Dim TH1, TH2, TH3, TH4 As Object
        Try
            If objAsigna.mx10_FH1 = Nothing Then TH1 = Nothing Else TH1 = CDate(objAsigna.mx10_FH1)
            If objAsigna.mx10_FH2 = Nothing Then TH2 = Nothing Else TH2 = CDate(objAsigna.mx10_FH2)
            If objAsigna.mx10_FH3 = Nothing Then TH3 = Nothing Else TH3 = CDate(objAsigna.mx10_FH3)
            If objAsigna.mx10_FH4 = Nothing Then TH4 = Nothing Else TH4 = CDate(objAsigna.mx10_FH4)

            rEvento.Fecha_Server = FechasHoras
            rEvento.FechaHoraServer = FechaHoraServer

            Select Case ProcesoActivo
                Case "AC"

                    ' Under "AC" both branches issue the identical insert, and only the complete
                    ' branch adds calculos_Registros. If no row has ID Id_RegistroEvento,
                    ' es_completo stays True and the complete branch runs.
                    If es_completo(Id_RegistroEvento, CnBase) Then
                        rEvento.Agregar_RegEventos(0, _
                                                   objAsigna.MX00_IDCLIENTE, _
                                                   objAsigna.MX04_ID, _
                                                   objPersonal.idSucursal, _
                                                   objPersonal.idEmpresa, _
                                                   objAsigna.mx10_ID, _
                                                   objAsigna.MX01_Id, _
                                                   Nothing, _
                                                   Nothing, _
                                                   Nothing, _
                                                   FechasHoras, _
                                                   Nothing, _
                                                   Nothing, _
                                                   Nothing, _
                                                   FechasHoras, _
                                                   TH1, _
                                                   TH2, _
                                                   TH3, _
                                                   TH4, _
                                                   0, _
                                                   0, _
                                                   0, _
                                                   0, _
                                                   0, _
                                                   "", _
                                                   -1, _
                                                   "", _
                                                   ObjConfXML.IDPunto, _
                                                   Nothing, _
                                                   Nothing, _
                                                   Nothing, _
                                                  "")

                        ' calculos_Registros runs after the exit is written and on the same open
                        ' connection, so it sees the row including this mark.
                        calculos_Registros(Id_RegistroEvento, objPersonal.idEmpresa, objPersonal.IdPersonal, CnBase)

                        Id_PersonaMarca = CLng(IdPersona)

                        ObjConfLocal.EscribirLog(DirLog, "-", 1)
                        ObjConfLocal.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                        ObjConfLocal.EscribirLog(DirLog, "Marcacion de Salida : " & FechasHoras.ToString, 1)

                    Else

                        rEvento.Agregar_RegEventos(0, _
                                                   objAsigna.MX00_IDCLIENTE, _
                                                   objAsigna.MX04_ID, _
                                                   objPersonal.idSucursal, _
                                                   objPersonal.idEmpresa, _
                                                   objAsigna.mx10_ID, _
                                                   objAsigna.MX01_Id, _
                                                   Nothing, _
                                                   Nothing, _
                                                   Nothing, _
                                                   FechasHoras, _
                                                   Nothing, _
                                                   Nothing, _
                                                   Nothing, _
                                                   FechasHoras, _
                                                   TH1, _
                                                   TH2, _
                                                   TH3, _
                                                   TH4, _
                                                   0, _
                                                   0, _
                                                   0, _
                                                   0, _
                                                   0, _
                                                   "", _
                                                   -1, _
                                                   "", _
                                                   ObjConfXML.IDPunto, _
                                                   Nothing, _
                                                   Nothing, _
                                                   Nothing, _
                                                  "")

                        Id_PersonaMarca = CLng(IdPersona)

                        ObjConfLocal.EscribirLog(DirLog, "-", 1)
                        ObjConfLocal.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                        ObjConfLocal.EscribirLog(DirLog, "Marcacion de Salida : " & FechasHoras.ToString, 1)


                    End If

                Case "AI"

                    ' Under "AI" the complete branch passes 1 in the 24th slot and the other
                    ' branch passes 0. The break-return handler passes -1 in that slot.
                    If es_completo(Id_RegistroEvento, CnBase) Then
                        rEvento.Agregar_RegEventos(Id_RegistroEvento, _
                                                   0, _
                                                   objAsigna.MX04_ID, _
                                                   0, _
                                                   0, _
                                                   objAsigna.mx10_ID, _
                                                   0, _
                                                   Nothing, _
                                                   Nothing, _
                                                   Nothing, _
                                                   FechasHoras, _
                                                   Nothing, _
                                                   Nothing, _
                                                   Nothing, _
                                                   FechasHoras, _
                                                   TH1, _
                                                   TH2, _
                                                   TH3, _
                                                   TH4, _
                                                   0, _
                                                   0, _
                                                   0, _
                                                   0, _
                                                   1, _
                                                   "", _
                                                   -1, _
                                                   "", _
                                                   0, _
                                                   Nothing, _
                                                   Nothing, _
                                                   Nothing, _
                                                   "")

                        ' As in "AC", calculos_Registros is called only when the row was already
                        ' complete before this exit.
                        calculos_Registros(Id_RegistroEvento, objPersonal.idEmpresa, objPersonal.IdPersonal, CnBase)

                        Id_PersonaMarca = CLng(IdPersona)

                        ObjConfLocal.EscribirLog(DirLog, "-", 1)
                        ObjConfLocal.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                        ObjConfLocal.EscribirLog(DirLog, "Marcacion de Salida : " & FechasHoras.ToString, 1)

                    Else

                        rEvento.Agregar_RegEventos(Id_RegistroEvento, _
                                                   0, _
                                                   objAsigna.MX04_ID, _
                                                   0, _
                                                   0, _
                                                   objAsigna.mx10_ID, _
                                                   0, _
                                                   Nothing, _
                                                   Nothing, _
                                                   Nothing, _
                                                   FechasHoras, _
                                                   Nothing, _
                                                   Nothing, _
                                                   Nothing, _
                                                   FechasHoras, _
                                                   TH1, _
                                                   TH2, _
                                                   TH3, _
                                                   TH4, _
                                                   0, _
                                                   0, _
                                                   0, _
                                                   0, _
                                                   0, _
                                                   "", _
                                                   -1, _
                                                   "", _
                                                   0, _
                                                   Nothing, _
                                                   Nothing, _
                                                   Nothing, _
                                                  "")

                        Id_PersonaMarca = CLng(IdPersona)

                        ObjConfLocal.EscribirLog(DirLog, "-", 1)
                        ObjConfLocal.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                        ObjConfLocal.EscribirLog(DirLog, "Marcacion de Salida : " & FechasHoras.ToString, 1)

                    End If

                    ' The record ID is queued after either branch. "AC" exits queue nothing.
                    objSinUnico.Agregar_RegaCola(Id_RegistroEvento)

            End Select

            rEvento = Nothing

            ' "S" is the message and printer text for an exit, shown only when no exception
            ' occurred.
            Retorna_MSG("S")
            Imprimir(MSG_Impresora("S"), FechasHoras)

            CnBase.Close()

        Catch ex As Exception

            Retorna_MSG("CL")
            CnBase.Close()

        End Try


        Fin_Marcacion()

        If FlagMarcaRut = True Then
            Deshabilita_ModoClave()
        End If

        ObjConfLocal = Nothing

    End Sub

    ''' <summary>
    ''' Shuts the form's capture down. FinalizaCaptura must run before the reference is cleared.
    ''' Afterwards oCaptura is Nothing, so this handler expects to run only once per capture object.
    ''' </summary>
    Private Sub ptbApagate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If FlagMarcaRut = True Then
            Deshabilita_ModoClave()
        End If

        ApagaTimerAccion()
        Apagate()

        Me.oCaptura.FinalizaCaptura()
        Me.oCaptura = Nothing

    End Sub


    ''' <summary>
    ''' Each key accepts either the top-row digit or the keypad digit. Only one KeyCode arrives per
    ''' event, so at most one handler runs per key press.
    ''' </summary>
    Private Sub MxFr_Display_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        If (e.KeyCode = Keys.NumPad1 Or e.KeyCode = Keys.D1) And btnEntrada.Enabled And PnlBtn.Visible Then btnEntrada_Click(sender, e)
        If (e.KeyCode = Keys.NumPad2 Or e.KeyCode = Keys.D2) And BtnSalColacion.Enabled And PnlBtn.Visible Then BtnSalColacion_Click(sender, e)
        If (e.KeyCode = Keys.NumPad3 Or e.KeyCode = Keys.D3) And BtnEntColacion.Enabled And PnlBtn.Visible Then BtnEntColacion_Click(sender, e)
        If (e.KeyCode = Keys.NumPad4 Or e.KeyCode = Keys.D4) And BtnSalida.Enabled And PnlBtn.Visible Then BtnSalida_Click(sender, e)

    End Sub


    ''' <summary>
    ''' False switches to the message panel and shows message "E". True restores the buttons and
    ''' restarts tmrIngreso.
    ''' </summary>
    Private Sub Desabilita_Habilita_Todo(ByVal Tipo As Boolean)

        If Tipo = False Then

            Call switch_Paneles(Panel_Activo.Panel_Mensaje)
            Call Retorna_MSG("E")

        Else

            Call switch_Paneles(Panel_Activo.Panel_Botones)
            tmrIngreso.Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' Leaves only entry and exit usable, turns off both break buttons, then shows the buttons and
    ''' starts the timer.
    ''' </summary>
    Private Sub DesabilitaColacion()

        BtnSalColacion.Enabled = False
        BtnEntColacion.Enabled = False
        BtnSalida.Enabled = True
        btnEntrada.Enabled = True

        switch_Paneles(Panel_Activo.Panel_Botones)

        tmrIngreso.Enabled = True

    End Sub

    ''' <summary>
    ''' Declared as a Function with no return type or value, so it returns Nothing and callers
    ''' ignore it. Both cases clear LblMensaje, so Retorna_MSG has to be called after this, never
    ''' before.
    ''' </summary>
    Public Function switch_Paneles(ByVal Panel As Panel_Activo)

        Select Case Panel

            Case Panel_Activo.Panel_Botones
                LblMensaje.Text = ""
                PnlBtn.Visible = True
                pnlMsg.Visible = False

            Case Panel_Activo.Panel_Mensaje
                LblMensaje.Text = ""
                pnlMsg.Visible = True
                ' The message panel is placed over the buttons' spot each time, so both panels
                ' share one screen position.
                pnlMsg.Location = PnlBtn.Location
                PnlBtn.Visible = False

        End Select

    End Function


#Region "Coneccion MJ9 SDK"


    ' -----------------------------------------
    'Estado botones
    ' -----------------------------------------
    Private Function es_completo(ByVal Id_Registro As Long, ByRef objConeccion As OleDb.OleDbConnection) As Boolean

        ' Starts at True and only sets False, so an ID with no matching row counts as complete.
        Dim fila As System.Data.DataTable = New System.Data.DataTable

        es_completo = True

        Dim SqlStr As String

        ' OleDb parameters bind by position to "?". The name given to Parameters.Add is only a
        ' label.
        SqlStr = "Select * From MX13_REG_EVENTO " & _
                  " Where MX13_ID=? "

        Dim dta As OleDb.OleDbDataAdapter
        dta = New OleDb.OleDbDataAdapter(SqlStr, objConeccion)

        dta.SelectCommand.Parameters.Add("MX13_ID", Id_Registro)
        ' AddWithKey loads key information along with the row. The rest of the function only reads
        ' the first row.
        dta.MissingSchemaAction = MissingSchemaAction.AddWithKey
        dta.Fill(fila)
        dta.Dispose()

        dta = Nothing

        If fila.Rows.Count > 0 Then

            ' A row with MX10_ASIGTURNO set is checked against its shift slots; a row without it
            ' is checked by the pattern of its stored marks.
            If Not IsDBNull(fila.Rows.Item(0).Item("MX10_ASIGTURNO")) Then

                ' When the shift defines both FH2 and FH3, the row is incomplete if FH3, FH2 or
                ' FH1 has neither a mark nor a _REAL value. The slots are checked in that order,
                ' and all three give False.
                If Not IsDBNull(fila.Rows.Item(0).Item("MX13_FH3_TURNO")) And Not IsDBNull(fila.Rows.Item(0).Item("MX13_FH2_TURNO")) Then

                    If IsDBNull(fila.Rows.Item(0).Item("MX13_FH3")) And IsDBNull(fila.Rows.Item(0).Item("MX13_FH3_REAL")) Then
                        es_completo = False
                    ElseIf IsDBNull(fila.Rows.Item(0).Item("MX13_FH2")) And IsDBNull(fila.Rows.Item(0).Item("MX13_FH2_REAL")) Then
                        es_completo = False
                    ElseIf IsDBNull(fila.Rows.Item(0).Item("MX13_FH1")) And IsDBNull(fila.Rows.Item(0).Item("MX13_FH1_REAL")) Then
                        es_completo = False
                    End If

                Else
                    ' A shift without both FH2 and FH3 only needs FH1 or FH1_REAL to be present.
                    If IsDBNull(fila.Rows.Item(0).Item("MX13_FH1")) And IsDBNull(fila.Rows.Item(0).Item("MX13_FH1_REAL")) Then
                        es_completo = False
                    End If
                End If

            Else

                ' For an unassigned row FH1 must be set, and FH2 and FH3 must both be set or both
                ' be empty. FH1+FH2 alone gives False, FH1 alone gives True, and FH1+FH2+FH3 gives
                ' True.
                If IsDBNull(fila.Rows.Item(0).Item("MX13_FH1")) Then
                    es_completo = False
                ElseIf Not IsDBNull(fila.Rows.Item(0).Item("MX13_FH2")) And IsDBNull(fila.Rows.Item(0).Item("MX13_FH3")) Then
                    es_completo = False
                ElseIf IsDBNull(fila.Rows.Item(0).Item("MX13_FH2")) And Not IsDBNull(fila.Rows.Item(0).Item("MX13_FH3")) Then
                    es_completo = False
                Else
                    es_completo = True
                End If

            End If

        End If

        fila = Nothing

    End Function


    ' DEFINICION SUB ALGGPRESENCIA (Fecha) --------------------------------------------
    Private Sub AlgPresencia(ByVal ObjEmpleado As MxCL_Personal, ByVal FechaHora As DateTime, ByRef cnbase As OleDb.OleDbConnection)

        Dim TAInicial As Double = 0 'DEC Al Inicio
        ' obtiene ID de Marcacion
        Dim ObjConfLocal As New MxCL_ConfXML(FileConf)

        ' Records the first mark after a person is identified. Each path writes one record, queues
        ' its new ID, resets Id_RegistroEvento to 0 and calls Fin_Marcacion.
        Id_RegistroEvento = 0

        ' Fixing "AC" here means later exit or break-return marks insert new rows unless
        ' ProcesoActivo is changed elsewhere.
        ProcesoActivo = "AC"

        If TA = 0 Then
            ' With TA at 0 and RegAsig "NO", the mark goes through objEvento.agregar_Registro
            ' instead of MxCl_RegEventos. That path uses the client ID from config, ends with
            ' message "D2" and prints nothing.
            If UCase(RegAsig) = "NO" Then

                ' The server date here comes from FechaHoraReal() rather than FechasHoras. The
                ' stored mark time is the FechaHora argument.
                objEvento.Fecha_Server = FechaHoraReal()
                objEvento.FechaHoraServer = FechaHoraServer

                objEvento.agregar_Registro(0, _
                                            ObjEmpleado.IdPersonal, _
                                            ObjEmpleado.idEmpresa, _
                                            ObjEmpleado.idSucursal, _
                                            ObjConfLocal.IDCliente, _
                                            FechaHora, _
                                            ObjConfXML.IDPunto, _
                                            "", _
                                            0)

                ' The new record's ID is taken from Identity on cnbase, queued, and then cleared
                ' back to 0.
                Id_RegistroEvento = CLng(Identity(cnbase, Nothing))

                objSinUnico.Agregar_RegaCola(Id_RegistroEvento)

                Id_RegistroEvento = 0

                Call Retorna_MSG("D2")
                Call Fin_Marcacion()

            Else

                ' With TA at 0 and assignment allowed, the person is recorded as having no
                ' registration. VarEstado becomes "EE2" and the labels are filled before the
                ' write.
                VarEstado = "EE2"
                lblTurno.Text = "Usted no tiene registro"
                lblPersona.Text = ObjEmpleado.Nombre & " " & ObjEmpleado.APaterno & " " & ObjEmpleado.AMaterno
                lblHora.Text = CStr(FechaHora)

                ' This branch writes on its own connection. Identity is asked on that same
                ' connection, and it is closed once the ID is queued.
                Dim CnBaseLocal As New OleDb.OleDbConnection
                CnBaseLocal.ConnectionString = strCon
                CnBaseLocal.Open()

                Dim rEvento As New MxCl_RegEventos(CnBaseLocal)

                ' Id_RegistroEvento is 0 at this point, so a new row is inserted. All eight time
                ' slots get FechasHoras, not the FechaHora argument, and the shift hours are
                ' Nothing. 1 goes in the 24th and 31st slots.
                rEvento.Agregar_RegEventos(Id_RegistroEvento, _
                                           ObjEmpleado.IdCliente, _
                                           0, _
                                           ObjEmpleado.idSucursal, _
                                           ObjEmpleado.idEmpresa, _
                                           0, _
                                           ObjEmpleado.IdPersonal, _
                                           FechasHoras, _
                                           FechasHoras, _
                                           FechasHoras, _
                                           FechasHoras, _
                                           FechasHoras, _
                                           FechasHoras, _
                                           FechasHoras, _
                                           FechasHoras, _
                                           Nothing, _
                                           Nothing, _
                                           Nothing, _
                                           Nothing, _
                                           0, _
                                           0, _
                                           0, _
                                           0, _
                                           1, _
                                           "", _
                                           -1, _
                                           "", _
                                           ObjConfXML.IDPunto, _
                                           Nothing, _
                                           Nothing, _
                                           1, _
                                           "")

                Id_RegistroEvento = CLng(Identity(CnBaseLocal, Nothing))

                objSinUnico.Agregar_RegaCola(Id_RegistroEvento)

                CnBaseLocal.Close()

                Id_RegistroEvento = 0

                Call Retorna_MSG("EE2")
                Imprimir(MSG_Impresora("EE2"), FechasHoras)
                Call Fin_Marcacion()

            End If

        Else

            ' The message panel and message "E" appear before the write. After the write,
            ' Retorna_MSG("EE2") is called.
            Call Desabilita_Habilita_Todo(False)
            lblTurno.Text = "Tiene Asignado " & objturno.Nombre
            lblPersona.Text = ObjEmpleado.Nombre & " " & ObjEmpleado.APaterno & " " & ObjEmpleado.AMaterno
            lblHora.Text = CStr(FechaHora)

            Dim rEventoOtro As New MxCl_RegEventos(cnbase)

            rEventoOtro.Fecha_Server = FechaHoraReal()
            rEventoOtro.FechaHoraServer = FechaHoraServer

            ' INGRESA LA ENTRADA NORMAL !!
            Dim TH1, TH2, TH3, TH4 As Object

            If objAsigna.mx10_FH1 = Nothing Then TH1 = Nothing Else TH1 = CDate(objAsigna.mx10_FH1)
            If objAsigna.mx10_FH2 = Nothing Then TH2 = Nothing Else TH2 = CDate(objAsigna.mx10_FH2)
            If objAsigna.mx10_FH3 = Nothing Then TH3 = Nothing Else TH3 = CDate(objAsigna.mx10_FH3)
            If objAsigna.mx10_FH4 = Nothing Then TH4 = Nothing Else TH4 = CDate(objAsigna.mx10_FH4)

            ' The assigned shift comes from objAsigna, and the FechaHora argument fills all eight
            ' time slots. The same 1 values as the unregistered path go in the 24th and 31st
            ' slots.
            rEventoOtro.Agregar_RegEventos(0, _
                                           objAsigna.MX00_IDCLIENTE, _
                                           objAsigna.MX04_ID, _
                                           ObjEmpleado.idSucursal, _
                                           ObjEmpleado.idEmpresa, _
                                           objAsigna.mx10_ID, _
                                           objAsigna.MX01_Id, _
                                           FechaHora, _
                                           FechaHora, _
                                           FechaHora, _
                                           FechaHora, _
                                           FechaHora, _
                                           FechaHora, _
                                           FechaHora, _
                                           FechaHora, _
                                           TH1, _
                                           TH2, _
                                           TH3, _
                                           TH4, _
                                           0, _
                                           0, _
                                           0, _
                                           0, _
                                           1, _
                                           "", _
                                           -1, _
                                           "", _
                                           ObjConfXML.IDPunto, _
                                           Nothing, _
                                           Nothing, _
                                           1, _
                                          "")

            ' Identity is read on cnbase, the connection rEventoOtro was built on.
            Id_RegistroEvento = CLng(Identity(cnbase, Nothing))

            objSinUnico.Agregar_RegaCola(Id_RegistroEvento)

            Id_RegistroEvento = 0

            Retorna_MSG("EE2")
            ' The printout shows FechasHoras while the stored times are FechaHora. The two agree
            ' only when the caller passes FechasHoras as FechaHora.
            Imprimir(MSG_Impresora("EE2"), FechasHoras)
            Call Fin_Marcacion()

        End If

    End Sub


#End Region

#End Region

End Class
