' Works out the minutes of overtime, work, lateness and absence for one attendance record and
' writes them back to that row. calculos_Registros reads a per-person tolerance from
' MxCl_Parametro and loads the event row by id. It compares the four punch times with the four
' shift times and stores the four totals in one transaction. date_diferencia supplies every minute
' difference and yields 0 when either time is missing.
Imports OleDb
Module MxFc_Calculos

    Public Sub calculos_Registros(ByVal Id_Registro As Long, ByVal Id_Empresa As Long, ByVal Id_Persona As Long, ByRef obx_Coneccion As OleDbConnection)
        'calculos de horas y tiempo de atraso y retiro
        Dim dt_entrada1 As Object, dt_entrada2 As Object
        Dim dt_Salida1 As Object, dt_Salida2 As Object
        Dim dt_Ent_AsigTur1 As Object, dt_Ent_AsigTur2 As Object
        Dim dt_Sal_AsigTur1 As Object, dt_Sal_AsigTur2 As Object
        Dim dt_HorasExtra As Long
        Dim dt_Atraso As Long
        Dim dt_Trabajado As Long
        Dim dt_Ausente As Long
        Dim Mx_Sql, Mx_Values As String
        Dim Mx_cmdSQL As OleDbCommand, Mx_Dta As OleDbDataAdapter
        Dim dtf_DataTable As New DataTable
        Dim ObjTransact As OleDbTransaction

        ' Totales a quitar despues de la fecha de Asignacion del turno laboral del personal
        Dim Tt_Hr_Quitar As Long = 0
        Dim tm_Parametro As MxCl_Parametro

        ' Parametros del personal
        tm_Parametro = New MxCl_Parametro(obx_Coneccion)
        tm_Parametro.VeParametros(Id_Persona)
        ' P1 is used below as a number of minutes added to the scheduled entry time, so 0 or less
        ' means no tolerance.
        Tt_Hr_Quitar = tm_Parametro.P1
        tm_Parametro = Nothing

        ' Datos Validos que se usaran 
        Mx_Sql = " SELECT * FROM mx13_reg_evento    "
        Mx_Sql += " WHERE mx13_id=?                 "
        Mx_Dta = New OleDbDataAdapter(Mx_Sql, obx_Coneccion)
        ' AddWithKey also loads the table's key information along with the columns.
        Mx_Dta.MissingSchemaAction = MissingSchemaAction.AddWithKey
        Mx_Dta.SelectCommand.Parameters.Add("@mx13_id", Id_Registro)
        Mx_Dta.Fill(dtf_DataTable)
        Mx_Dta.Dispose()
        Mx_Dta = Nothing
        If dtf_DataTable.Rows.Count > 0 Then
            ' DBNull becomes Nothing, so date_diferencia treats a missing punch as 0 minutes
            ' instead of failing in CDate.
            dt_entrada1 = IIf(IsDBNull(dtf_DataTable.Rows(0).Item("mx13_fh1")), Nothing, dtf_DataTable.Rows(0).Item("mx13_fh1"))
            dt_entrada2 = IIf(IsDBNull(dtf_DataTable.Rows(0).Item("mx13_fh2")), Nothing, dtf_DataTable.Rows(0).Item("mx13_fh2"))
            dt_Salida1 = IIf(IsDBNull(dtf_DataTable.Rows(0).Item("mx13_fh3")), Nothing, dtf_DataTable.Rows(0).Item("mx13_fh3"))
            dt_Salida2 = IIf(IsDBNull(dtf_DataTable.Rows(0).Item("mx13_fh4")), Nothing, dtf_DataTable.Rows(0).Item("mx13_fh4"))

            dt_Ent_AsigTur1 = IIf(IsDBNull(dtf_DataTable.Rows(0).Item("mx13_fh1_Turno")), Nothing, dtf_DataTable.Rows(0).Item("mx13_fh1_Turno"))
            dt_Ent_AsigTur2 = IIf(IsDBNull(dtf_DataTable.Rows(0).Item("mx13_fh2_Turno")), Nothing, dtf_DataTable.Rows(0).Item("mx13_fh2_Turno"))
            dt_Sal_AsigTur1 = IIf(IsDBNull(dtf_DataTable.Rows(0).Item("mx13_fh3_Turno")), Nothing, dtf_DataTable.Rows(0).Item("mx13_fh3_Turno"))
            dt_Sal_AsigTur2 = IIf(IsDBNull(dtf_DataTable.Rows(0).Item("mx13_fh4_Turno")), Nothing, dtf_DataTable.Rows(0).Item("mx13_fh4_Turno"))

            Mx_Values = IIf(IsDBNull(dtf_DataTable.Rows(0).Item("MX13_HRDISC")), Nothing, dtf_DataTable.Rows(0).Item("MX13_HRDISC"))
            'Solo si esta asignado el turno el empleado.
            If Not IsDBNull(dtf_DataTable.Rows(0).Item("MX10_ASIGTURNO")) Then
                ' Horas de atraso
                If Tt_Hr_Quitar > 0 Then
                    ' The tolerance only decides whether lateness counts; past it, the full delay
                    ' is charged. Entry 08:20, shift 08:00, P1 = 10 gives 20, not 10.
                    If CDate(dt_entrada1) <= CDate(dt_Ent_AsigTur1).AddMinutes(Tt_Hr_Quitar) Then
                        dt_Atraso = 0
                    Else
                        dt_Atraso = IIf((date_diferencia(dt_entrada1, dt_Ent_AsigTur1) > 0), date_diferencia(dt_entrada1, dt_Ent_AsigTur1), 0)
                    End If
                Else
                    dt_Atraso = IIf((date_diferencia(dt_entrada1, dt_Ent_AsigTur1) > 0), date_diferencia(dt_entrada1, dt_Ent_AsigTur1), 0)
                End If
                'horas extras
                dt_HorasExtra = IIf((date_diferencia(dt_Salida2, dt_Sal_AsigTur2) > 0), date_diferencia(dt_Salida2, dt_Sal_AsigTur2), 0)
                ' A null column arrives as Nothing, which VB treats as equal to "", so both tests
                ' catch a missing discount.
                If Mx_Values = "" Or Mx_Values = Nothing Then
                    ' Total span minus the fh3 - fh2 gap: 08:00 to 17:00 is 540, a 13:00 to 14:00
                    ' gap is 60, giving 480.
                    dt_Trabajado = IIf((date_diferencia(dt_Salida2, dt_entrada1) > 0), date_diferencia(dt_Salida2, dt_entrada1), 0) - IIf((date_diferencia(dt_Salida1, dt_entrada2) > 0), date_diferencia(dt_Salida1, dt_entrada2), 0)
                Else
                    ' The discount is taken only when the span is larger than it. A span of 540
                    ' with a discount of 60 gives 480, while a span of 30 stays 30.
                    dt_Trabajado = IIf((date_diferencia(dt_Salida2, dt_entrada1) > 0), date_diferencia(dt_Salida2, dt_entrada1), 0) - IIf((date_diferencia(dt_Salida2, dt_entrada1) > Mx_Values), Mx_Values, 0)
                End If
                ' With no scheduled middle times, the shift is one block and only an early
                ' departure counts as absence. Leaving at 17:30 for an 18:00 end gives 30.
                If IsNothing(dt_Ent_AsigTur2) And IsNothing(dt_Sal_AsigTur1) Then
                    dt_Ausente = IIf((date_diferencia(dt_Sal_AsigTur2, dt_Salida2) > 0), date_diferencia(dt_Sal_AsigTur2, dt_Salida2), 0)
                Else
                    ' Adds the early departure to the combined deviations at the middle times.
                    ' That second sum is floored at zero as a whole, so a negative part can cancel
                    ' a positive one.
                    dt_Ausente = IIf((date_diferencia(dt_Sal_AsigTur2, dt_Salida2) > 0), date_diferencia(dt_Sal_AsigTur2, dt_Salida2), 0) + IIf(((date_diferencia(dt_Ent_AsigTur2, dt_entrada2) + (date_diferencia(dt_Salida1, dt_Sal_AsigTur1))) < 0), 0, date_diferencia(dt_Ent_AsigTur2, dt_entrada2) + (date_diferencia(dt_Salida1, dt_Sal_AsigTur1)))
                End If
            Else
                ' With no shift assigned there is no schedule to compare against, so only worked
                ' minutes are computed.
                dt_Atraso = 0
                dt_HorasExtra = 0
                dt_Ausente = 0
                If Mx_Values = "" Or Mx_Values = Nothing Then
                    If (date_diferencia(dt_Salida1, dt_entrada2) > 0) Then
                        dt_Trabajado = IIf((date_diferencia(dt_Salida2, dt_entrada1) > 0), date_diferencia(dt_Salida2, dt_entrada1) - date_diferencia(dt_Salida1, dt_entrada2), 0)
                    Else
                        dt_Trabajado = IIf((date_diferencia(dt_Salida2, dt_entrada1) > 0), date_diferencia(dt_Salida2, dt_entrada1), 0)
                    End If
                Else
                    dt_Trabajado = IIf((date_diferencia(dt_Salida2, dt_entrada1) > 0), date_diferencia(dt_Salida2, dt_entrada1) - Mx_Values, 0)
                End If
            End If


            Mx_Sql = " UPDATE  mx13_reg_evento           "
            Mx_Sql += " SET mx13_min_extras = ?,         "
            Mx_Sql += " mx13_min_trabajados = ?,         "
            Mx_Sql += " mx13_min_atraso     = ?,         "
            Mx_Sql += " mx13_min_ausente    = ? "
            Mx_Sql += " WHERE mx13_id = ?                "
            Try
                ' The four totals are written together, and any exception rolls back and is not
                ' rethrown, so the caller cannot tell the update failed.
                ObjTransact = obx_Coneccion.BeginTransaction()
                Mx_cmdSQL = New OleDbCommand(Mx_Sql, obx_Coneccion, ObjTransact)
                Mx_cmdSQL.Parameters.Add("@mx13_min_extras", dt_HorasExtra)
                Mx_cmdSQL.Parameters.Add("@mx13_min_trabajados", dt_Trabajado)
                Mx_cmdSQL.Parameters.Add("@mx13_min_atraso", dt_Atraso)
                Mx_cmdSQL.Parameters.Add("@mx13_min_ausente", dt_Ausente)
                Mx_cmdSQL.Parameters.Add("@mx13_id", Id_Registro)
                Mx_cmdSQL.ExecuteNonQuery()
                Mx_cmdSQL.Dispose()
                Mx_cmdSQL = Nothing
                ObjTransact.Commit()
            Catch Mx_io As Exception
                ObjTransact.Rollback()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Returns FechaMayor minus FechaMenor in minutes, which can be negative, or 0 if either
    ''' argument is Nothing. Callers wrap it in IIf to keep only positive values.
    ''' </summary>
    Public Function date_diferencia(ByVal FechaMayor As Object, ByVal FechaMenor As Object) As Long
        Dim dt_DateDif As Long = 0
        If Not IsNothing(FechaMenor) _
            And Not IsNothing(FechaMayor) Then

            ' DateDiff with Minute counts the minute boundaries crossed, so 08:00 to 08:20 gives
            ' 20. The week arguments do not affect minute intervals.
            dt_DateDif = DateDiff(DateInterval.Minute, CDate(FechaMenor), CDate(FechaMayor), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1)
        End If
        Return dt_DateDif
    End Function
End Module
