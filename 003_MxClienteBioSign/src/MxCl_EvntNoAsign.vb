Imports OleDb

''' <summary>
''' A punch with no shift assigned, kept as a record closed at once (every slot holds its time).
''' </summary>
Public Class MxCl_EvntNoAsign

    Private Conexion As OleDbConnection
    Public Fecha_Server As Date
    Public FechaHoraServer As Boolean

    Public Sub New(ByRef Conexion As OleDbConnection)
        Me.Conexion = Conexion
    End Sub

    Public Sub agregar_Registro(ByVal Id As Long, ByVal IdPersona As Long, ByVal IdEmpresa As Long, ByVal IdSucursal As Long, ByVal IdCliente As Long, ByVal FechaHora As Date, ByVal IdPunto As Long, ByVal Observacion As String, ByVal Tipo As Long)
        Dim Registro As New MxCl_RegEventos(Conexion) With {.Fecha_Server = Fecha_Server, .FechaHoraServer = FechaHoraServer}
        Registro.Agregar_RegEventos(Id, IdCliente, Nothing, IdSucursal, IdEmpresa, Nothing, IdPersona, FechaHora, FechaHora, FechaHora, FechaHora, FechaHora, FechaHora, FechaHora, FechaHora,
                                    Nothing, Nothing, Nothing, Nothing, 0, 0, 0, 0, 1, Observacion, -1, "", IdPunto, Nothing, Tipo, 0, "")
    End Sub

End Class
