Imports OleDb

''' <summary>
''' The shift assignments of MX10_ASIGNACIONTURNO; LeeAsignacionTurnos loads one into the fields
''' (mx10_ID 0 when there is none).
''' </summary>
Public Class MxCl_AsignacionTurnos

    Private Conexion As OleDbConnection
    Public mx10_ID As Long
    Public MX04_ID As Long
    Public MX00_IDCLIENTE As Long
    Public MX01_Id As Long
    ''' <summary>
    ''' The shift's entry, lunch out, lunch in and exit; Nothing when the shift has no such time.
    ''' </summary>
    Public mx10_FH1, mx10_FH2, mx10_FH3, mx10_FH4 As Object
    Public MX10_HRDISC As Object

    Public Sub New(ByRef Conexion As OleDbConnection)
        Me.Conexion = Conexion
    End Sub

    ''' <summary>
    ''' The person's assignment under way at Fecha: begun within the last Dias days, starting at
    ''' most Margen minutes later and ending (its exit, or its entry) at most Margen minutes
    ''' before. The latest such one wins.
    ''' </summary>
    Public Sub LeeAsignacionTurnos(ByVal Margen As Long, ByVal IdPersona As Long, ByVal Fecha As Date, ByVal Dias As Long)
        Dim Filas As DataTable = MxMd_BD.Consultar(Conexion, "SELECT * FROM MX10_ASIGNACIONTURNO WHERE MX01_ID=? AND FECHAELIMINACION IS NULL AND MX10_FH1 <= ? AND MX10_FH1 >= ? AND COALESCE(MX10_FH4,MX10_FH1) >= ? ORDER BY MX10_FH1 DESC",
                                                   IdPersona, Fecha.AddMinutes(Margen), Fecha.AddDays(-Dias), Fecha.AddMinutes(-Margen))
        mx10_ID = 0 : MX04_ID = 0 : MX00_IDCLIENTE = 0 : MX01_Id = 0
        mx10_FH1 = Nothing : mx10_FH2 = Nothing : mx10_FH3 = Nothing : mx10_FH4 = Nothing : MX10_HRDISC = Nothing
        If Filas.Rows.Count = 0 Then Exit Sub
        Dim Fila As DataRow = Filas.Rows(0)
        mx10_ID = CLng(Fila("MX10_ID"))
        MX04_ID = CLng(Fila("MX04_ID"))
        MX00_IDCLIENTE = CLng(Fila("MX00_IDCLIENTE"))
        MX01_Id = CLng(Fila("MX01_ID"))
        mx10_FH1 = Valor(Fila("MX10_FH1"))
        mx10_FH2 = Valor(Fila("MX10_FH2"))
        mx10_FH3 = Valor(Fila("MX10_FH3"))
        mx10_FH4 = Valor(Fila("MX10_FH4"))
        If Filas.Columns.Contains("MX10_HRDISC") Then MX10_HRDISC = Valor(Fila("MX10_HRDISC"))
    End Sub

    ''' <summary>
    ''' True when the assignment already has a record with its exit.
    ''' </summary>
    Public Function Busca_AsigTurno_RegEvento_Cerrado(ByVal IdAsignacion As Long) As Boolean
        Return MxMd_BD.Consultar(Conexion, "SELECT MX13_ID FROM MX13_REG_EVENTO WHERE MX10_ASIGTURNO=? AND MX13_FH4 IS NOT NULL AND FECHAELIMINACION IS NULL", IdAsignacion).Rows.Count > 0
    End Function

    ''' <summary>
    ''' Deletes the assignments that began more than DiasAsignaturno days before Fecha.
    ''' </summary>
    Public Sub Elimina_AsigTurno_Antiguos(ByVal Fecha As Date)
        MxMd_BD.Ejecutar(Conexion, "DELETE FROM MX10_ASIGNACIONTURNO WHERE MX10_FH1 < ?", Fecha.AddDays(-DiasAsignaturno))
    End Sub

    Private Shared Function Valor(ByVal Dato As Object) As Object
        Return If(IsDBNull(Dato), Nothing, Dato)
    End Function

End Class
