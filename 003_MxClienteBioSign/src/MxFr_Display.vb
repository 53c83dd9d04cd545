' Records meal-break return and shift exit marks for a clock-in display form, writing each one
' through MxCl_RegEventos on a new OleDb connection. Both button handlers read per-mark state held
' in the fields (objAsigna, objPersonal, FechasHoras, ProcesoActivo, Id_RegistroEvento), so those
' fields must be filled before a button is pressed. The handlers branch on ProcesoActivo. "AC"
' passes 0 as the record id along with the assignment and personnel ids. "AI" passes
' Id_RegistroEvento and then queues that id with objSinUnico. After the write each handler shows a
' message, prints a receipt and then runs Fin_Marcacion whether the write worked or not.
Imports System.Threading
Imports OleDb
Imports MxStdBioSign.MxCL_Log_BioSign
Imports MxStdBioSign.FuncionesGlobales

Partial Public Class MxFr_Display
    Inherits MxFr_Display3
    ''' <summary>
    ''' DesabilitaColacion turns the two meal-break buttons off and turns entry and exit on.
    ''' </summary>
    Friend WithEvents btnEntrada As System.Windows.Forms.Button
    Friend WithEvents BtnSalColacion As System.Windows.Forms.Button
    Friend WithEvents BtnEntColacion As System.Windows.Forms.Button
    Friend WithEvents BtnSalida As System.Windows.Forms.Button
    ''' <summary>
    ''' DesabilitaColacion starts this timer again once the button panel is showing.
    ''' </summary>
    Friend WithEvents tmrIngreso As System.Windows.Forms.Timer
    Friend WithEvents LblMensaje As System.Windows.Forms.Label
    Friend WithEvents PnlBtn As System.Windows.Forms.Panel
    Friend WithEvents pnlMsg As System.Windows.Forms.Panel
    Friend WithEvents lblHora As System.Windows.Forms.Label
    Friend WithEvents lblPersona As System.Windows.Forms.Label
    Friend WithEvents lblTurno As System.Windows.Forms.Label
    ''' <summary>
    ''' ptbApagate_Click calls FinalizaCaptura on this object as the last step of switching off.
    ''' </summary>
    Private WithEvents oCaptura As PrilaVia.Capturadora

    Private objEvento As MxCl_EvntNoAsign
    Private objAsigna As MxCl_AsignacionTurnos
    Private objPersonal As MxCL_Personal
    Private objturno As MxCl_Turno
    Private ObjConfXML As MxStdBioSign.MxCL_ConfXML
    Private RegAsig As String
    ''' <summary>
    ''' Picks the write path in both handlers. Only "AC" and "AI" write anything; any other value
    ''' skips the Select but still shows the success message and prints.
    ''' </summary>
    Private ProcesoActivo As String
    Private VarEstado As String
    ''' <summary>
    ''' Time of the current mark. It is set as Fecha_Server, passed as the event time, and written
    ''' to the log and the printed receipt.
    ''' </summary>
    Private FechasHoras As Date
    Private IdPersona, TA As Double
    ''' <summary>
    ''' Id_RegistroEvento is the record id used by the "AI" path and by the es_completo check on
    ''' exit. Id_PersonaMarca receives IdPersona at the end of each handler.
    ''' </summary>
    Private Id_RegistroEvento, Id_PersonaMarca As Long

    ''' <summary>
    ''' Writes a meal-break return mark for the current person using the assignment's four shift
    ''' times, then logs, prints and ends the mark.
    ''' </summary>
    Private Sub BtnEntColacion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ObjCnfAplic As New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
        Dim cnbase As New OleDb.OleDbConnection
        Dim Obj_RegEventos As MxCl_RegEventos

        cnbase.ConnectionString = Mx_Def_Generales.strCon
        cnbase.Open()

        Obj_RegEventos = New MxCl_RegEventos(cnbase)

        ' The action timer is stopped and the message panel shown before any database work, so
        ' this happens even if the write below fails.
        ApagaTimerAccion()
        switch_Paneles(Panel_Activo.Panel_Mensaje)

        Try
            ' Declared without a type, these are Object and can hold either Nothing or a Date. An
            ' unset assignment slot is forwarded as Nothing instead of going through CDate.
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
                    ' A client id of 0 on the assignment falls back to the IDCLIENTE value in the
                    ' config file, and a person id of 0 falls back to objPersonal.IdPersonal. IIf
                    ' evaluates both branches, so the config value is read even when it is not
                    ' used.
                    Obj_RegEventos.Agregar_RegEventos(0, IIf(objAsigna.MX00_IDCLIENTE = 0, ObjConfXML.ExtraerValoresXML(Mx_Def_Generales.FileConf, "IDCLIENTE"), objAsigna.MX00_IDCLIENTE), objAsigna.MX04_ID, objPersonal.idSucursal, objPersonal.idEmpresa, objAsigna.mx10_ID, IIf(objAsigna.MX01_Id = 0, objPersonal.IdPersonal, objAsigna.MX01_Id), Nothing, Nothing, FechasHoras, Nothing, Nothing, Nothing, FechasHoras, Nothing, Fh1, Fh2, Fh3, Fh4, 0, 0, 0, 0, -1, "", -1, "", ObjConfXML.IDPunto, Nothing, 0, 0, "")
                    ObjCnfAplic.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
                    ObjCnfAplic.EscribirLog(Mx_Def_Generales.DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                    ObjCnfAplic.EscribirLog(Mx_Def_Generales.DirLog, "Marcacion de Entrada Colacion: " & FechasHoras.ToString, 1)
                Case "AI"
                    ' Passes the existing Id_RegistroEvento with zeros for the client, branch,
                    ' company, person and point ids, then queues that id with objSinUnico.
                    Obj_RegEventos.Agregar_RegEventos(Id_RegistroEvento, 0, objAsigna.MX04_ID, 0, 0, objAsigna.mx10_ID, 0, Nothing, Nothing, FechasHoras, Nothing, Nothing, Nothing, FechasHoras, Nothing, Fh1, Fh2, Fh3, Fh4, 0, 0, 0, 0, -1, "", -1, "", 0, Nothing, 0, 0, "")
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
            ' An exception in the write, message or print shows the "CL" message instead. The
            ' connection is closed on both paths.
            Retorna_MSG("CL")
            cnbase.Close()
        End Try

        ' This runs after success or failure, as do the key-mode reset and the copy of IdPersona
        ' into Id_PersonaMarca.
        Fin_Marcacion()

        If Mx_Def_Generales.FlagMarcaRut Then
            Deshabilita_ModoClave()
        End If

        Id_PersonaMarca = IdPersona
        ObjCnfAplic = Nothing
    End Sub

    ''' <summary>
    ''' Writes a shift exit mark. When es_completo reports the record as complete, it also runs
    ''' calculos_Registros on it.
    ''' </summary>
    Private Sub BtnSalida_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ObjCnfAplic As New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
        Dim cnbase As New OleDb.OleDbConnection
        Dim Obj_RegEventos As MxCl_RegEventos

        cnbase.ConnectionString = Mx_Def_Generales.strCon
        cnbase.Open()

        Obj_RegEventos = New MxCl_RegEventos(cnbase)

        ApagaTimerAccion()
        switch_Paneles(Panel_Activo.Panel_Mensaje)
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
                    ' In "AC" both branches make the same Agregar_RegEventos call and differ only
                    ' by the calculation. Unlike the meal-break return, a client or person id of 0
                    ' is passed through without any fallback.
                    If es_completo(Id_RegistroEvento, cnbase) Then
                        Obj_RegEventos.Agregar_RegEventos(0, objAsigna.MX00_IDCLIENTE, objAsigna.MX04_ID, objPersonal.idSucursal, objPersonal.idEmpresa, objAsigna.mx10_ID, objAsigna.MX01_Id, Nothing, Nothing, Nothing, FechasHoras, Nothing, Nothing, Nothing, FechasHoras, Fh1, Fh2, Fh3, Fh4, 0, 0, 0, 0, 0, "", -1, "", ObjConfXML.IDPunto, Nothing, 0, 0, "")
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
                        ' A complete record passes 1 as the 24th argument instead of 0, and it
                        ' also gets the calculation.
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

                    ' The id is queued after either branch of the completeness check.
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

    ''' <summary>
    ''' Resets key mode when FlagMarcaRut is set, stops the action timer, runs Apagate and then ends
    ''' capture on oCaptura, in that order.
    ''' </summary>
    Private Sub ptbApagate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Mx_Def_Generales.FlagMarcaRut Then
            Deshabilita_ModoClave()
        End If
        ApagaTimerAccion()
        Apagate()
        oCaptura.FinalizaCaptura()
    End Sub


    ''' <summary>
    ''' Returns the form to its button state: entry and exit are enabled, both meal-break buttons
    ''' are disabled, the button panel is shown and tmrIngreso is restarted.
    ''' </summary>
    Private Sub DesabilitaColacion()

        Me.BtnSalColacion.Enabled = False
        Me.BtnEntColacion.Enabled = False
        Me.BtnSalida.Enabled = True
        Me.btnEntrada.Enabled = True
        switch_Paneles(Panel_Activo.Panel_Botones)
        Me.tmrIngreso.Enabled = True

    End Sub

    ''' <summary>
    ''' Returns the minutes from FechaCadena2 to FechaCadena1, or 0 when either string is blank. For
    ''' example, "09:30" and "08:00" give 90, and the same values swapped give -90.
    ''' </summary>
    Private Function date_diferencia(ByVal FechaCadena1 As String, ByVal FechaCadena2 As String) As Long
        date_diferencia = 0
        If FechaCadena1.Trim <> "" And FechaCadena2.Trim <> "" Then
            If FechaCadena1.Trim <> "" And FechaCadena2.Trim = "" Then
                Exit Function
            ElseIf FechaCadena2.Trim <> "" And FechaCadena1.Trim = "" Then
                Exit Function
            Else

                date_diferencia = DateDiff(DateInterval.Minute, CDate(FechaCadena2), CDate(FechaCadena1))
            End If
        End If

    End Function


End Class
