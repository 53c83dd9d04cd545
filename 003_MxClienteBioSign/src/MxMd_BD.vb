Imports OleDb

''' <summary>
''' Queries of the data classes on the point's database: "?" values bound by position.
''' </summary>
Module MxMd_BD

    ''' <summary>
    ''' The adapter opens a closed connection for the fill and closes it again. OLE DB ignores
    ''' parameter names, so the values bind in order to the "?" marks.
    ''' </summary>
    Public Function Consultar(ByVal Conexion As OleDbConnection, ByVal Sql As String, ByVal ParamArray Valores As Object()) As DataTable
        Dim Datos As New DataTable
        Dim Adaptador As New OleDbDataAdapter(Sql, Conexion)
        For Each Valor As Object In Valores
            Adaptador.SelectCommand.Parameters.Add("?", Valor)
        Next
        Adaptador.Fill(Datos)
        Return Datos
    End Function

    ''' <summary>
    ''' Unlike Consultar, this needs an already open connection. The affected row count is dropped.
    ''' </summary>
    Public Sub Ejecutar(ByVal Conexion As OleDbConnection, ByVal Sql As String, ByVal ParamArray Valores As Object())
        Dim Comando As New OleDbCommand(Sql, Conexion)
        For Each Valor As Object In Valores
            Comando.Parameters.Add("?", Valor)
        Next
        Comando.ExecuteNonQuery()
    End Sub

End Module
