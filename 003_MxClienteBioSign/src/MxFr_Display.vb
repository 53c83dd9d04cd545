Imports System.Threading
Imports OleDb
Imports MxStdBioSign.MxCL_Log_BioSign
Imports MxStdBioSign.FuncionesGlobales

Partial Public Class MxFr_Display
    Inherits System.Windows.Forms.Form
    Friend WithEvents btnEntrada As System.Windows.Forms.Button
    Friend WithEvents BtnSalColacion As System.Windows.Forms.Button
    Friend WithEvents BtnEntColacion As System.Windows.Forms.Button
    Friend WithEvents BtnSalida As System.Windows.Forms.Button
    Friend WithEvents tmrIngreso As System.Windows.Forms.Timer
    Friend WithEvents LblMensaje As System.Windows.Forms.Label
    Friend WithEvents PnlBtn As System.Windows.Forms.Panel
    Friend WithEvents pnlMsg As System.Windows.Forms.Panel
    Friend WithEvents lblHora As System.Windows.Forms.Label
    Friend WithEvents lblPersona As System.Windows.Forms.Label
    Friend WithEvents lblTurno As System.Windows.Forms.Label
    Private WithEvents oCaptura As PrilaVia.Capturadora

    Private objEvento As MxCl_EvntNoAsign
    Private objAsigna As MxCl_AsignacionTurnos
    Private objPersonal As MxCL_Personal
    Private objturno As MxCl_Turno
    Private ObjConfXML As MxStdBioSign.MxCL_ConfXML
    Private RegAsig As String
    Private ProcesoActivo As String
    Private VarEstado As String
    Private FechasHoras As Date
    Private IdPersona, TA As Double
    Private Id_RegistroEvento, Id_PersonaMarca As Long

    Private Sub BtnEntColacion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ObjCnfAplic As New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
        Dim cnbase As New OleDb.OleDbConnection
        Dim Obj_RegEventos As MxCl_RegEventos

        cnbase.ConnectionString = Mx_Def_Generales.strCon
        ' Open runs before the Try, so a failure to open is not turned into the "CL" message.
        cnbase.Open()

        Obj_RegEventos = New MxCl_RegEventos(cnbase)

        ApagaTimerAccion()
        swicth_Paneles(Panel_Activo.Panel_Mensaje)

        Try
            Dim Fh1, Fh2, Fh3, Fh4

            ' Each shift time is converted with CDate only when it is set. Unset times are passed
            ' on as Nothing.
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

            Obj_RegEventos.Fecha_Server = FechasHoras
            Obj_RegEventos.FechaHoraServer = Mx_Def_Generales.FechaHoraServer

            Select Case ProcesoActivo
                Case "AC"
                    ' Id 0 makes a new record. A zero client id on the assignment falls back to
                    ' IDCLIENTE from the configuration file. A zero person id falls back to
                    ' objPersonal.IdPersonal.
                    Obj_RegEventos.Agregar_RegEventos(0, IIf(objAsigna.MX00_IDCLIENTE = 0, ObjConfXML.ExtraerValoresXML(Mx_Def_Generales.FileConf, "IDCLIENTE"), objAsigna.MX00_IDCLIENTE), objAsigna.MX04_ID, objPersonal.idSucursal, objPersonal.idEmpresa, objAsigna.mx10_ID, IIf(objAsigna.MX01_Id = 0, objPersonal.IdPersonal, objAsigna.MX01_Id), Nothing, Nothing, FechasHoras, Nothing, Nothing, Nothing, FechasHoras, Nothing, Fh1, Fh2, Fh3, Fh4, 0, 0, 0, 0, -1, "", -1, "", ObjConfXML.IDPunto, Nothing, 0, 0, "")
                    ObjCnfAplic.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
                    ObjCnfAplic.EscribirLog(Mx_Def_Generales.DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                    ObjCnfAplic.EscribirLog(Mx_Def_Generales.DirLog, "Marcacion de Entrada Colacion: " & FechasHoras.ToString, 1)
                Case "AI"
                    ' Updates the existing record, so the client, branch, company and person are
                    ' passed as 0.
                    Obj_RegEventos.Agregar_RegEventos(Id_RegistroEvento, 0, objAsigna.MX04_ID, 0, 0, objAsigna.mx10_ID, 0, Nothing, Nothing, FechasHoras, Nothing, Nothing, Nothing, FechasHoras, Nothing, Fh1, Fh2, Fh3, Fh4, 0, 0, 0, 0, -1, "", -1, "", 0, Nothing, 0, 0, "")
                    ' Only the "AI" path queues a sync here. An "AC" insert is not queued by this
                    ' handler.
                    Mx_Def_Generales.objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
                    ObjCnfAplic.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
                    ObjCnfAplic.EscribirLog(Mx_Def_Generales.DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                    ObjCnfAplic.EscribirLog(Mx_Def_Generales.DirLog, "Marcacion de Entrada Colacion: " & FechasHoras.ToString, 1)
            End Select

            Obj_RegEventos = Nothing

            Retorna_MSG("EC")

            Imprimir(MSG_Impresora("EC"), FechasHoras)
            cnbase.Close()
        Catch ex As Exception
            ' Any failure while writing, logging or printing shows "CL" instead of "EC". The
            ' connection is still closed.
            Retorna_MSG("CL")
            cnbase.Close()
        End Try

        ' Runs on both success and failure, so the screen always leaves the punch state.
        Fin_Marcacion()

        If Mx_Def_Generales.FlagMarcaRut Then
            Deshabilita_ModoClave()
        End If

        ' Recorded after the punch whatever its outcome.
        Id_PersonaMarca = IdPersona
        ObjCnfAplic = Nothing
    End Sub

    Private Sub BtnSalida_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ObjCnfAplic As New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
        Dim cnbase As New OleDb.OleDbConnection
        Dim Obj_RegEventos As MxCl_RegEventos

        cnbase.ConnectionString = Mx_Def_Generales.strCon
        cnbase.Open()

        Obj_RegEventos = New MxCl_RegEventos(cnbase)

        ApagaTimerAccion()
        swicth_Paneles(Panel_Activo.Panel_Mensaje)
        Try

            Dim Fh1, Fh2, Fh3, Fh4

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

            Obj_RegEventos.Fecha_Server = FechasHoras
            Obj_RegEventos.FechaHoraServer = Mx_Def_Generales.FechaHoraServer

            Select Case ProcesoActivo
                Case "AC"
                    ' Completeness is judged on the stored record before this exit is written. The
                    ' exit punch itself does not count toward it.
                    If es_completo(Id_RegistroEvento, cnbase) Then
                        Obj_RegEventos.Agregar_RegEventos(0, objAsigna.MX00_IDCLIENTE, objAsigna.MX04_ID, objPersonal.idSucursal, objPersonal.idEmpresa, objAsigna.mx10_ID, objAsigna.MX01_Id, Nothing, Nothing, Nothing, FechasHoras, Nothing, Nothing, Nothing, FechasHoras, Fh1, Fh2, Fh3, Fh4, 0, 0, 0, 0, 0, "", -1, "", ObjConfXML.IDPunto, Nothing, 0, 0, "")
                        ' Totals are recalculated only after the exit has been written, and only
                        ' for a record es_completo accepted.
                        MxFc_Calculos.calculos_Registros(Id_RegistroEvento, objPersonal.idEmpresa, objPersonal.IdPersonal, cnbase)
                        ObjCnfAplic.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
                        ObjCnfAplic.EscribirLog(Mx_Def_Generales.DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                        ObjCnfAplic.EscribirLog(Mx_Def_Generales.DirLog, "Marcacion de Salida : " & FechasHoras.ToString, 1)
                    Else
                        Obj_RegEventos.Agregar_RegEventos(0, objAsigna.MX00_IDCLIENTE, objAsigna.MX04_ID, objPersonal.idSucursal, objPersonal.idEmpresa, objAsigna.mx10_ID, objAsigna.MX01_Id, Nothing, Nothing, Nothing, FechasHoras, Nothing, Nothing, Nothing, FechasHoras, Fh1, Fh2, Fh3, Fh4, 0, 0, 0, 0, 0, "", -1, "", ObjConfXML.IDPunto, Nothing, 0, 0, "")
                        ObjCnfAplic.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
                        ObjCnfAplic.EscribirLog(Mx_Def_Generales.DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                        ObjCnfAplic.EscribirLog(Mx_Def_Generales.DirLog, "Marcacion de Salida : " & FechasHoras.ToString, 1)
                    End If

                Case "AI"
                    If es_completo(Id_RegistroEvento, cnbase) Then
                        ' A complete record passes 1 in this position, and an incomplete one
                        ' passes 0.
                        Obj_RegEventos.Agregar_RegEventos(Id_RegistroEvento, 0, objAsigna.MX04_ID, 0, 0, objAsigna.mx10_ID, 0, Nothing, Nothing, Nothing, FechasHoras, Nothing, Nothing, Nothing, FechasHoras, Fh1, Fh2, Fh3, Fh4, 0, 0, 0, 0, 1, "", -1, "", 0, Nothing, 0, 0, "")
                        MxFc_Calculos.calculos_Registros(Id_RegistroEvento, objPersonal.idEmpresa, objPersonal.IdPersonal, cnbase)
                        ObjCnfAplic.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
                        ObjCnfAplic.EscribirLog(Mx_Def_Generales.DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                        ObjCnfAplic.EscribirLog(Mx_Def_Generales.DirLog, "Marcacion de Salida : " & FechasHoras.ToString, 1)
                    Else
                        Obj_RegEventos.Agregar_RegEventos(Id_RegistroEvento, 0, objAsigna.MX04_ID, 0, 0, objAsigna.mx10_ID, 0, Nothing, Nothing, Nothing, FechasHoras, Nothing, Nothing, Nothing, FechasHoras, Fh1, Fh2, Fh3, Fh4, 0, 0, 0, 0, 0, "", -1, "", 0, Nothing, 0, 0, "")
                        ObjCnfAplic.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
                        ObjCnfAplic.EscribirLog(Mx_Def_Generales.DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                        ObjCnfAplic.EscribirLog(Mx_Def_Generales.DirLog, "Marcacion de Salida : " & FechasHoras.ToString, 1)
                    End If

                    ' In "AI" the existing record is queued for sync whichever branch ran. Both
                    ' branches write to Id_RegistroEvento rather than to a new record.
                    Mx_Def_Generales.objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
            End Select

            Obj_RegEventos = Nothing

            Retorna_MSG("S")

            Imprimir(MSG_Impresora("S"), FechasHoras)
            cnbase.Close()
        Catch ex As Exception
            Retorna_MSG("CL")
            cnbase.Close()
        End Try

        Fin_Marcacion()

        If Mx_Def_Generales.FlagMarcaRut Then
            Deshabilita_ModoClave()
        End If

        Id_PersonaMarca = IdPersona
        ObjCnfAplic = Nothing

    End Sub

    Private Sub ptbApagate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Mx_Def_Generales.FlagMarcaRut Then
            Deshabilita_ModoClave()
        End If
        ApagaTimerAccion()
        Apagate()
        oCaptura.FinalizaCaptura()
    End Sub

    Private Sub MxFr_Display_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' A digit key triggers a punch only while the button panel is visible and that button is
        ' enabled. Keys 1 to 4 map to entry, meal out, meal return and exit.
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

    Private Sub Desabilita_Habilita_Todo(ByVal Tipo As Boolean)

        If Tipo = False Then
            Retorna_MSG("E")
            swicth_Paneles(Panel_Activo.Panel_Mensaje)
        Else
            swicth_Paneles(Panel_Activo.Panel_Botones)
            tmrIngreso.Enabled = True
        End If

    End Sub

    Private Sub DesabilitaColacion()

        Me.BtnSalColacion.Enabled = False
        Me.BtnEntColacion.Enabled = False
        Me.BtnSalida.Enabled = True
        Me.btnEntrada.Enabled = True
        swicth_Paneles(Panel_Activo.Panel_Botones)
        Me.tmrIngreso.Enabled = True

    End Sub

    ''' <summary>
    ''' Both branches clear LblMensaje. Any message must therefore be set after the switch, as the
    ''' click handlers do with Retorna_MSG.
    ''' </summary>
    Function swicth_Paneles(ByVal Panel As Panel_Activo)
        Select Case Panel
            Case Panel_Activo.Panel_Botones
                Me.LblMensaje.Text = ""
                Me.PnlBtn.Visible = True
                Me.pnlMsg.Visible = False
            Case Panel_Activo.Panel_Mensaje
                Me.LblMensaje.Text = ""
                Me.pnlMsg.Visible = True
                ' The message panel is placed where the button panel sits, so the two take turns
                ' in the same spot.
                Me.pnlMsg.Location = Me.PnlBtn.Location
                Me.PnlBtn.Visible = False
        End Select
    End Function
    ''' <summary>
    ''' Decides whether the stored day record already holds the punches its shape requires. It
    ''' starts from True, so an id with no matching row counts as complete.
    ''' </summary>
    Private Function es_completo(ByVal Id_Registro As Long, ByRef objConeccion As OleDb.OleDbConnection) As Boolean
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
                ' A shift with both a second and a third slot needs all three earlier punches. A
                ' shift without them needs only the first.
                If Not IsDBNull(dtbRegEvento.Rows(0)("MX13_FH3_TURNO")) And Not IsDBNull(dtbRegEvento.Rows(0)("MX13_FH2_TURNO")) Then
                    ' A punch counts as present when either its marked column or its _REAL column
                    ' holds a value. The record is incomplete only when both are DBNull.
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
                ' Without an assigned shift, the first punch is required. The second and third
                ' must be both present or both absent. Exactly one of them means a break half
                ' recorded.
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
    ''' Returns the minutes from FechaCadena2 to FechaCadena1. For example, "08:00" and "17:30" give
    ''' 570, and the reversed order gives -570. Either argument being blank gives 0. Neither may be
    ''' Nothing, because Trim is called on both.
    ''' </summary>
    Private Function date_diferencia(ByVal FechaCadena1 As String, ByVal FechaCadena2 As String) As Long
        date_diferencia = 0
        If FechaCadena1.Trim <> "" And FechaCadena2.Trim <> "" Then
            If FechaCadena1.Trim <> "" And FechaCadena2.Trim = "" Then
                Exit Function
            ElseIf FechaCadena2.Trim <> "" And FechaCadena1.Trim = "" Then
                Exit Function
            Else

                ' CDate parses using the current culture, so the strings must be in a format that
                ' culture accepts.
                date_diferencia = DateDiff(DateInterval.Minute, CDate(FechaCadena2), CDate(FechaCadena1))
            End If
        End If

    End Function

    Private Sub AlgPresencia(ByVal ObjEmpleado As MxCL_Personal, ByVal FechaHora As DateTime, ByRef cnbase As OleDb.OleDbConnection)
        Dim FT As Double = 0
        Dim ObjCnfAplic As New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
        ' Clearing the record id and setting "AC" here means a later button press inserts a new
        ' record (id 0) rather than updating a prior one.
        Id_RegistroEvento = 0
        ProcesoActivo = "AC"

        If TA = 0 Then
            ' The comparison ignores case, so "no", "No" and "NO" all take this path.
            If UCase(RegAsig) = "NO" Then
                objEvento.Fecha_Server = Mx_Def_Generales.FechaHoraReal
                objEvento.FechaHoraServer = Mx_Def_Generales.FechaHoraServer
                objEvento.agregar_Registro(0, ObjEmpleado.IdPersonal, ObjEmpleado.idEmpresa, ObjEmpleado.idSucursal, ObjCnfAplic.IDCliente, FechaHora, ObjConfXML.IDPunto, "", 0)
                Id_RegistroEvento = Mx_Def_Generales.Identity(cnbase, Nothing)
                Mx_Def_Generales.objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
                ' The id is needed only to queue the sync. It is zeroed at once so nothing else
                ' reuses it.
                Id_RegistroEvento = 0

                Retorna_MSG("D2")

                Fin_Marcacion()

            Else
                VarEstado = "EE2"
                Me.lblTurno.Text = "Usted no tiene registro"

                Me.lblPersona.Text = ObjEmpleado.Nombre & " " & ObjEmpleado.APaterno & " " & ObjEmpleado.AMaterno

                Me.lblHora.Text = FechaHora

                Dim cnbase2 As New OleDb.OleDbConnection

                cnbase2.ConnectionString = Mx_Def_Generales.strCon
                cnbase2.Open()

                Dim ObjEvent As New MxCl_RegEventos(cnbase2)
                ' Id_RegistroEvento is 0 here, so a new record is inserted. Every time slot holds
                ' the same FechasHoras value.
                ObjEvent.Agregar_RegEventos(Id_RegistroEvento, ObjEmpleado.IdCliente, 0, ObjEmpleado.idSucursal, ObjEmpleado.idEmpresa, 0, ObjEmpleado.IdPersonal, FechasHoras, FechasHoras, FechasHoras, FechasHoras, FechasHoras, FechasHoras, FechasHoras, FechasHoras, Nothing, Nothing, Nothing, Nothing, 0, 0, 0, 0, 1, "", -1, "", ObjConfXML.IDPunto, Nothing, 0, 1, "")
                ' The new id is read on cnbase2, the connection that performed the insert, before
                ' it is closed. Closing first would lose the connection the identity belongs to.
                Id_RegistroEvento = Mx_Def_Generales.Identity(cnbase2, Nothing)
                Mx_Def_Generales.objSinUnico.Agregar_RegaCola(Id_RegistroEvento)

                cnbase2.Close()

                ' Reset after queueing, so no later handler writes into the record just created.
                Id_RegistroEvento = 0

                Retorna_MSG("EE2")

                Imprimir(MSG_Impresora("EE2"), FechasHoras)
                Fin_Marcacion()

            End If
        Else
            ' Shows the message panel first, so no punch button is offered while this automatic
            ' record is written.
            Desabilita_Habilita_Todo(False)
            Me.lblTurno.Text = "Tiene Asignado " & objturno.Nombre
            Me.lblPersona.Text = ObjEmpleado.Nombre & " " & ObjEmpleado.APaterno & " " & ObjEmpleado.AMaterno
            Me.lblHora.Text = FechaHora

            Dim objRegevento As New MxCl_RegEventos(cnbase)

            objRegevento.Fecha_Server = Mx_Def_Generales.FechaHoraReal
            objRegevento.FechaHoraServer = Mx_Def_Generales.FechaHoraServer

            Dim Fh1, Fh2, Fh3, Fh4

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


            ' A new record for the assigned shift. All eight time slots take FechaHora, and the
            ' shift times come from objAsigna.
            objRegevento.Agregar_RegEventos(0, objAsigna.MX00_IDCLIENTE, objAsigna.MX04_ID, ObjEmpleado.idSucursal, ObjEmpleado.idEmpresa, objAsigna.mx10_ID, objAsigna.MX01_Id, FechaHora, FechaHora, FechaHora, FechaHora, FechaHora, FechaHora, FechaHora, FechaHora, Fh1, Fh2, Fh3, Fh4, 0, 0, 0, 0, 1, "", -1, "", ObjConfXML.IDPunto, Nothing, 0, 1, "")

            ' Read right after the insert on the same cnbase that objRegevento uses, so the queued
            ' id is the row just written.
            Id_RegistroEvento = Mx_Def_Generales.Identity(cnbase, Nothing)

            Mx_Def_Generales.objSinUnico.Agregar_RegaCola(Id_RegistroEvento)

            Id_RegistroEvento = 0

            Retorna_MSG("EE2")

            Imprimir(MSG_Impresora("EE2"), FechasHoras)
            Fin_Marcacion()
        End If

    End Sub

End Class
