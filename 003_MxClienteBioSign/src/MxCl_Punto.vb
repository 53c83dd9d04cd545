Imports OleDb

''' <summary>
''' The point's own row (MX02_PUNTO): the dates of its last upload, download, update and
''' verification.
''' </summary>
Public Class MxCl_Punto

    Private Conexion As OleDbConnection

    Public Sub New(ByRef Conexion As OleDbConnection)
        Me.Conexion = Conexion
    End Sub

    ''' <summary>
    ''' Columns 1 to 4: last upload, download, update and verification; Nothing without a row.
    ''' </summary>
    Public ReadOnly Property FH_Procesos As DataTable
        Get
            Dim Filas As DataTable = MxMd_BD.Consultar(Conexion, "SELECT MX02_ID,MX02_FHSUBIDA,MX02_FHBAJADA,MX02_FHACTUALIZACION,MX02_FHVERIFICACION FROM MX02_PUNTO")
            Return If(Filas.Rows.Count = 0, Nothing, Filas)
        End Get
    End Property

End Class
