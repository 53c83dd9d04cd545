' Part of the central-server stand-in: its store, an SQLite file reached through the Jet stand-in.
Imports MxStdBioSign

Public Module Almacen

    Public Archivo As String

    Private Function Comando(ByVal Conexion As OleDb.OleDbConnection, ByVal Sql As String, ByVal Valores As Object()) As OleDb.OleDbCommand
        Dim Resultado As New OleDb.OleDbCommand(Sql, Conexion)
        For Each Valor As Object In Valores
            Resultado.Parameters.Add("?", Valor)
        Next
        Return Resultado
    End Function

    Public Function Tabla(ByVal Nombre As String, ByVal Sql As String, ByVal ParamArray Valores As Object()) As DataTable
        Dim Resultado As New DataTable(Nombre)
        Using Conexion As New OleDb.OleDbConnection("Data Source=" & Archivo)
            Dim Adaptador As New OleDb.OleDbDataAdapter(Sql, Conexion)
            Adaptador.SelectCommand = Comando(Conexion, Sql, Valores)
            Adaptador.Fill(Resultado)
        End Using
        Return Resultado
    End Function

    Public Function Valor(ByVal Sql As String, ByVal ParamArray Valores As Object()) As Object
        Dim Filas As DataTable = Tabla("Valor", Sql, Valores)
        Return If(Filas.Rows.Count = 0 OrElse IsDBNull(Filas.Rows(0)(0)), Nothing, Filas.Rows(0)(0))
    End Function

    ''' <summary>
    ''' Runs the statement; for an INSERT, returns the new row's id.
    ''' </summary>
    Public Function Ejecutar(ByVal Sql As String, ByVal ParamArray Valores As Object()) As Long
        Using Conexion As New OleDb.OleDbConnection("Data Source=" & Archivo)
            Conexion.Open()
            Comando(Conexion, Sql, Valores).ExecuteNonQuery()
            Dim Lector As OleDb.OleDbDataReader = Comando(Conexion, "select @@Identity", {}).ExecuteReader()
            Lector.Read()
            Ejecutar = CLng(Lector(0))
            Lector.Close()
        End Using
    End Function

    ''' <summary>
    ''' The point's row of PUNTO, Nothing for an unknown point.
    ''' </summary>
    Public Function Punto(ByVal IdPunto As Object) As DataRow
        Dim Id As Long
        If Not Long.TryParse(CStr(IdPunto), Id) Then Return Nothing
        Dim Filas As DataTable = Tabla("PUNTO", "SELECT * FROM PUNTO WHERE ID=?", Id)
        Return If(Filas.Rows.Count = 0, Nothing, Filas.Rows(0))
    End Function

    ''' <summary>
    ''' True when the point's flag Columna of PUNTO is set (1).
    ''' </summary>
    Public Function Bandera(ByVal IdPunto As Object, ByVal Columna As String) As Boolean
        Dim Fila As DataRow = Punto(IdPunto)
        Return Fila IsNot Nothing AndAlso CLng(Fila(Columna)) = 1
    End Function

    Public Function Empaquetar(ByVal ParamArray Tablas As DataTable()) As Byte()
        Dim Datos As New DataSet
        Datos.Tables.AddRange(Tablas)
        Return MxCL_Compresion.CompressDataSet(Datos)
    End Function

    Public Function SinPuntos(ByVal Rut As String) As String
        Return UCase(Replace(Replace(Rut, ".", ""), "-", ""))
    End Function

End Module
