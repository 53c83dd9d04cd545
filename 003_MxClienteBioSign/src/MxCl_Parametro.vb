Imports OleDb

''' <summary>
''' The point's settings of MX18_CONFIGURACION: P1 minutes of grace for lateness, P4 "NO" when
''' punches without a shift are kept as unassigned events, P5 minutes around a shift within which
''' a punch belongs to it, and the fingerprint identify threshold.
''' </summary>
Public Class MxCl_Parametro

    Private Conexion As OleDbConnection
    Public P1 As Long = 0
    Public P4 As String = ""
    Public P5 As Long = 120

    Public Sub New(ByRef Conexion As OleDbConnection)
        Me.Conexion = Conexion
    End Sub

    ''' <summary>
    ''' Loads the settings that apply to the person (the point's).
    ''' </summary>
    Public Sub VeParametros(ByVal IdPersona As Long)
        Dim Filas As DataTable = MxMd_BD.Consultar(Conexion, "SELECT MX18_P1,MX18_P4,MX18_P5 FROM MX18_CONFIGURACION WHERE FECHAELIMINACION IS NULL")
        If Filas.Rows.Count = 0 Then Exit Sub
        If Not IsDBNull(Filas.Rows(0)("MX18_P1")) Then P1 = CLng(Filas.Rows(0)("MX18_P1"))
        If Not IsDBNull(Filas.Rows(0)("MX18_P4")) Then P4 = CStr(Filas.Rows(0)("MX18_P4"))
        If Not IsDBNull(Filas.Rows(0)("MX18_P5")) Then P5 = CLng(Filas.Rows(0)("MX18_P5"))
    End Sub

    ''' <summary>
    ''' The identify threshold; the current one when the table has none.
    ''' </summary>
    Public Function LeerTolerancia() As Long
        Dim Filas As DataTable = MxMd_BD.Consultar(Conexion, "SELECT MX18_TOLERANCIA FROM MX18_CONFIGURACION WHERE FECHAELIMINACION IS NULL AND MX18_TOLERANCIA IS NOT NULL")
        Return If(Filas.Rows.Count = 0, Tolerancia, CLng(Filas.Rows(0)(0)))
    End Function

End Class
