' Dispatches one captured mark for one employee to the routine that processes it. The method loads
' the employee's parameters, the shift assignment for the mark time and the shift itself. These
' are shared through form fields (FechasHoras, TA, RegAsig and the parameter, assignment and shift
' objects), and then the employee's last open event record is looked up. Presence-marking
' employees always go to AlgPresencia. Otherwise, no open record selects AlgCompletos, and an
' existing record selects AlgIncompleto, which also receives the record table and the
' MxCl_RegEventos instance.
Imports OleDb
Imports MxStdBioSign
Partial Public Class MxFr_Display

    ' Ejecuccion Algoritmos
    Private Sub Ejecucion_Algoritmos(ByVal objEmpleado As MxCL_Personal, ByVal FechaHora As DateTime, ByRef cnbase As OleDb.OleDbConnection)
        Dim Personal As Double, MxBdx As MxCL_ConfXML, objreg As MxCl_RegEventos, dt As New DataTable
        FechasHoras = FechaHora
        Personal = objEmpleado.IdPersonal()
        MxBdx = New MxCL_ConfXML(FileConf)
        objEvento = New MxCl_EvntNoAsign(cnbase)
        objpara = New MxCl_Parametro(cnbase)
        objAsigna = New MxCl_AsignacionTurnos(cnbase)
        objturno = New MxCl_Turno(cnbase)
        ObjConfXML = New MxCL_ConfXML(FileConf)
        ' The entry timer is disabled before processing, so it cannot tick again while this mark
        ' is being handled.
        TmrIngreso.Enabled = False
        MxBdx.EscribirLog(DirLog, "Inicio Ejecuccion Algoritmo", 1)
        objpara.VeParametros(Personal)
        MxBdx.EscribirLog(DirLog, "Lee asignaciòn de turno", 1)
        objAsigna.LeeAsignacionTurnos(objpara.P5, Personal, FechasHoras, 1)
        TA = objAsigna.mx10_ID
        Dim vExistePreAsig As Boolean
        If Not TA = 0 Then
            vExistePreAsig = objAsigna.Busca_AsigTurno_RegEvento_Cerrado(TA)
        End If
        MxBdx.EscribirLog(DirLog, "Turno Asignado: " & TA, 1)
        
        ' An assignment that already has a closed event is treated as no assignment: TA becomes 0
        ' and the assignment fields are cleared, so LeerTurno below receives Nothing as the shift
        ' id.
        If vExistePreAsig Then
            TA = 0
            objAsigna.MX04_ID = Nothing
            objAsigna.mx10_ID = Nothing
            objAsigna.mx10_FH1 = Nothing
            objAsigna.mx10_FH2 = Nothing
            objAsigna.mx10_FH3 = Nothing
            objAsigna.mx10_FH4 = Nothing
        End If
        RegAsig = objpara.P4
        objturno.LeerTurno(objAsigna.MX04_ID)
        objreg = New MxCl_RegEventos(cnbase)
        dt = objreg.Traer_ultimoReg(CLng(Personal))
        If dt.Rows().Count() = 0 Then
            MxBdx.EscribirLog(DirLog, "No se encontraron registros abiertos el dìa de hoy", 1)
            If objEmpleado.Presencia() = 1 Then
                MxBdx.EscribirLog(DirLog, "Se detecto que la persona marca Presencia", 1)

                AlgPresencia(objEmpleado, FechaHora, cnbase)
            Else
                AlgCompletos(objEmpleado, FechaHora, cnbase)
            End If
        Else
            If objEmpleado.Presencia() = 1 Then
                MxBdx.EscribirLog(DirLog, "Se detecto que la persona marca Presencia", 1)
                AlgPresencia(objEmpleado, FechaHora, cnbase)
            Else
                MxBdx.EscribirLog(DirLog, "Se encontro un registro abierto el dìa de hoy", 1)
                AlgIncompleto(objEmpleado, FechaHora, cnbase, dt, objreg, 0)
            End If
        End If
        MxBdx = Nothing
    End Sub
End Class
