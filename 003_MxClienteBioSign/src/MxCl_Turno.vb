Imports OleDb

''' <summary>
''' A shift of MX04_TURNO.
''' </summary>
Public Class MxCl_Turno

    Private Conexion As OleDbConnection
    Public Nombre As String = ""

    Public Sub New(ByRef Conexion As OleDbConnection)
        Me.Conexion = Conexion
    End Sub

    ''' <summary>
    ''' Nombre becomes "" when no shift has that id or its name is null, so a previously read name
    ''' never lingers.
    ''' </summary>
    Public Sub LeerTurno(ByVal IdTurno As Long)
        Dim Filas As DataTable = MxMd_BD.Consultar(Conexion, "SELECT MX04_NOMBRE FROM MX04_TURNO WHERE MX04_ID=?", IdTurno)
        Nombre = If(Filas.Rows.Count = 0 OrElse IsDBNull(Filas.Rows(0)(0)), "", CStr(Filas.Rows(0)(0)))
    End Sub

End Class
