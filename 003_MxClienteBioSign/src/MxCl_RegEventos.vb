Imports OleDb

''' <summary>
''' The punches of MX13_REG_EVENTO: a day's record holds the entry, lunch out, lunch in and exit
''' (MX13_FH1 to MX13_FH4), their real times and the shift's.
''' </summary>
Public Class MxCl_RegEventos

    Private Conexion As OleDbConnection
    ''' <summary>
    ''' The date stamped as FECHAACTUALIZACION on what Agregar_RegEventos writes.
    ''' </summary>
    Public Fecha_Server As Date
    Public FechaHoraServer As Boolean

    ''' <summary>
    ''' The columns of Agregar_RegEventos's values 2 to 24, in order.
    ''' </summary>
    Private Shared ReadOnly Columnas As String() = {"MX00_IDCLIENTE", "MX04_IDTURNO", "MX07_IDSUCURSAL", "MX05_IDEMPRESA", "MX10_ASIGTURNO", "MX01_ID",
        "MX13_FH1", "MX13_FH2", "MX13_FH3", "MX13_FH4", "MX13_FH1_REAL", "MX13_FH2_REAL", "MX13_FH3_REAL", "MX13_FH4_REAL",
        "MX13_FH1_TURNO", "MX13_FH2_TURNO", "MX13_FH3_TURNO", "MX13_FH4_TURNO",
        "MX13_MIN_EXTRAS", "MX13_MIN_TRABAJADOS", "MX13_MIN_ATRASO", "MX13_MIN_AUSENTE", "MX13_COMPLETO"}

    Public Sub New(ByRef Conexion As OleDbConnection)
        Me.Conexion = Conexion
    End Sub

    ''' <summary>
    ''' Id 0 adds a record (Nothing is left empty). Another id updates that record with the values
    ''' given: Nothing, 0 and -1 leave a column as it is. Completo 1 marks the day complete; the
    ''' point and the presence flag are written on a new record. Observacion, IdJustificacion,
    ''' Glosa, Reservado, Tipo and Comentario are not kept by the point.
    ''' </summary>
    Public Sub Agregar_RegEventos(ByVal Id As Long, ByVal IdCliente As Object, ByVal IdTurno As Object, ByVal IdSucursal As Object, ByVal IdEmpresa As Object, ByVal IdAsignacion As Object, ByVal IdPersona As Object,
                                  ByVal FH1 As Object, ByVal FH2 As Object, ByVal FH3 As Object, ByVal FH4 As Object,
                                  ByVal FH1_Real As Object, ByVal FH2_Real As Object, ByVal FH3_Real As Object, ByVal FH4_Real As Object,
                                  ByVal FH1_Turno As Object, ByVal FH2_Turno As Object, ByVal FH3_Turno As Object, ByVal FH4_Turno As Object,
                                  ByVal MinExtras As Object, ByVal MinTrabajados As Object, ByVal MinAtraso As Object, ByVal MinAusente As Object, ByVal Completo As Object,
                                  ByVal Observacion As Object, ByVal IdJustificacion As Object, ByVal Glosa As Object, ByVal IdPunto As Object,
                                  ByVal Reservado As Object, ByVal Tipo As Object, ByVal Presencia As Object, ByVal Comentario As Object)
        Dim Valores As Object() = {IdCliente, IdTurno, IdSucursal, IdEmpresa, IdAsignacion, IdPersona, FH1, FH2, FH3, FH4, FH1_Real, FH2_Real, FH3_Real, FH4_Real,
                                   FH1_Turno, FH2_Turno, FH3_Turno, FH4_Turno, MinExtras, MinTrabajados, MinAtraso, MinAusente, If(Completo = 1, 1, 0)}
        If Id = 0 Then
            MxMd_BD.Ejecutar(Conexion, "INSERT INTO MX13_REG_EVENTO (" & String.Join(",", Columnas) & ",MX13_IDPUNTO,MX13_PRESENCIA,FECHAACTUALIZACION) VALUES (" & String.Join(",", Columnas.Select(Function(c) "?")) & ",?,?,?)",
                             Valores.Concat({IdPunto, Presencia, Fecha_Server}).ToArray())
        Else
            Dim Cambios = Enumerable.Range(0, Columnas.Length).Where(Function(i) Not (Valores(i) Is Nothing OrElse IsDBNull(Valores(i)) OrElse (IsNumeric(Valores(i)) AndAlso (Valores(i) = 0 OrElse Valores(i) = -1)))).ToList()
            MxMd_BD.Ejecutar(Conexion, "UPDATE MX13_REG_EVENTO SET " & String.Join(",", Cambios.Select(Function(i) Columnas(i) & "=?")) & If(Cambios.Count > 0, ",", "") & "FECHAACTUALIZACION=? WHERE MX13_ID=?",
                             Cambios.Select(Function(i) Valores(i)).Concat({Fecha_Server, Id}).ToArray())
        End If
    End Sub

    ''' <summary>
    ''' The person's records of today still open (no exit), newest first.
    ''' </summary>
    Public Function Traer_ultimoReg(ByVal IdPersona As Long) As DataTable
        Return MxMd_BD.Consultar(Conexion, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=? AND FECHAELIMINACION IS NULL AND MX13_FH4 IS NULL AND COALESCE(MX13_FH1,MX13_FH2,MX13_FH3) >= ? ORDER BY MX13_ID DESC", IdPersona, FechaHoraReal().Date)
    End Function

    Public Function Traer_RegEventos(ByVal Id As Long) As DataTable
        Return MxMd_BD.Consultar(Conexion, "SELECT * FROM MX13_REG_EVENTO WHERE MX13_ID=?", Id)
    End Function

    ''' <summary>
    ''' Deletes the records already on the server whose last punch is older than DiasRegEvento
    ''' days before Fecha.
    ''' </summary>
    Public Sub Elimina_RegEventos_Antiguos(ByVal Fecha As Date)
        MxMd_BD.Ejecutar(Conexion, "DELETE FROM MX13_REG_EVENTO WHERE ID_SERVIDOR IS NOT NULL AND COALESCE(MX13_FH4,MX13_FH3,MX13_FH2,MX13_FH1) < ?", Fecha.AddDays(-DiasRegEvento))
    End Sub

End Class
