''' <summary>
''' Holds the connection passed in without opening or closing it. The caller owns it and must keep
''' it open, because schema reads and commands need an open connection.
''' </summary>
Public Class MxCl_Estructura

    ' Esta clase posee funciones para ver la estructura 
    ' de una base de datos Access

#Region "Variables Privadas"

    Private Con As OleDb.OleDbConnection

#End Region

    Public Sub New(ByRef Conexion As OleDb.OleDbConnection)

        Con = Conexion

    End Sub

#Region "Administración de Columnas"

    Public Function ExisteColumna(ByVal Tabla As String, ByVal Columna As String) As Boolean

        ' Esta funcion retornara TRUE si existe la columna solicitada.
        ' En caso de que la tabla solicitada no exista, retornará FALSE

        ' Rescatamos todo el conjunto de esquema "Columns"
        Dim SchemaColumnas As DataTable = Con.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, Tabla, Nothing})

        ' Hay que tratar al esquema como matriz, por eso usamos un object.
        Dim Registro As DataRow
        ' The restrictions are catalog, schema, table, column. An unknown table gives no rows, so
        ' the answer is False.
        Dim Columnas As New ArrayList
        For Each Registro In SchemaColumnas.Rows
            Columnas.Add(Registro("COLUMN_NAME"))
        Next

        ' ArrayList.Contains uses Equals, so the name match is case-sensitive.
        Return Columnas.Contains(Columna)

    End Function

    Public Function ListarColumnas(ByVal Tabla As String) As String()

        ' Esta funcion devolverá un arreglo de columnas que posee la tabla.
        ' En caso de no existir la tabla, retornará un arreglo vacio.

        ' Rescatamos todo el conjunto de esquema "Columns"
        Dim SchemaColumnas As DataTable = Con.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, Tabla, Nothing})

        ' Hay que tratar al esquema como matriz, por eso usamos un object.
        Dim Registro As DataRow
        Dim Columnas As New ArrayList
        For Each Registro In SchemaColumnas.Rows
            Columnas.Add(Registro("COLUMN_NAME"))
        Next
        ' An unknown table yields an empty array, not Nothing.
        Return Columnas.ToArray(GetType(String))
    End Function

    Public Function TraerColumna(ByVal Tabla As String, ByVal Columna As String) As DataColumn

        ' Esta funcion devuelve una columna con todos sus atributos
        ' en existir la columna solicitada. De lo contrario retornará NULO

        Try
            Dim Sql As String
            ' The table name goes into the SQL as-is, so it must be a plain name. WHERE 1=2
            ' fetches no rows, only the schema.
            Sql = "SELECT * FROM " & Tabla & " WHERE 1=2"

            Dim Da As New OleDb.OleDbDataAdapter(Sql, Con)
            Dim Dt As New DataTable
            Da.FillSchema(Dt, SchemaType.Mapped)
            Da = Nothing

            ' Returns Nothing both when the column is absent and, through the Catch, when the
            ' query fails, such as for a missing table.
            Return Dt.Columns(Columna)

        Catch ex As Exception

            Return Nothing

        End Try

    End Function

    Public Sub CrearColumna(ByVal Tabla As String, ByVal Columna As String, ByVal CadenaCreacion As String)

        ' Esta funcion creara una columna si es que no existe y es que la tabla existe

        If ExisteTabla(Tabla) Then
            If Not ExisteColumna(Tabla, Columna) Then
                Dim Sql As String

                ' CadenaCreacion is the raw type clause, for example "TEXT(50)". The existence
                ' checks make a repeated call a no-op.
                Sql = "ALTER TABLE " & Tabla & " ADD " & Columna & " " & CadenaCreacion

                Dim Cm As New OleDb.OleDbCommand(Sql, Con)
                Cm.ExecuteNonQuery()
            End If
        End If

    End Sub

    Public Sub AlterarColumna(ByVal Tabla As String, ByVal Columna As String, ByVal CadenaAlteracion As String)

        ' Esta funcion alterara una columna si es que existe y es que la tabla existe

        If ExisteTabla(Tabla) Then
            If ExisteColumna(Tabla, Columna) Then
                Dim Sql As String

                ' A missing table or column makes this a silent no-op.
                Sql = "ALTER TABLE " & Tabla & " ALTER COLUMN " & Columna & " " & CadenaAlteracion

                Dim Cm As New OleDb.OleDbCommand(Sql, Con)
                Cm.ExecuteNonQuery()
            End If
        End If

    End Sub

#End Region

#Region "Administración de Tablas"

    Public Function ListarTablas() As String()

        ' Esta funcion devolverá un arreglo de las tablas que posee la base de datos.

        ' Rescatamos todo el conjunto de esquema "Tables"
        Dim SchemaTablas As DataTable = Con.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})

        ' Hay que tratar al esquema como matriz, por eso usamos un object.
        Dim Registro As DataRow
        ' The "TABLE" restriction leaves out views and system tables.
        Dim Tablas As New ArrayList
        For Each Registro In SchemaTablas.Rows
            Tablas.Add(Registro("TABLE_NAME"))
        Next
        Return Tablas.ToArray(GetType(String))

    End Function

    Public Function ExisteTabla(ByVal Tabla As String) As Boolean

        ' Esta funcion retornara TRUE si existe la tabla solicitada.
        ' En caso de que la tabla solicitada no exista, retornará FALSE

        ' Rescatamos todo el conjunto de esquema "Tables"
        Dim SchemaTablas As DataTable = Con.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})

        ' Hay que tratar al esquema como matriz, por eso usamos un object.
        Dim Registro As DataRow
        Dim Tablas As New ArrayList
        For Each Registro In SchemaTablas.Rows
            Tablas.Add(Registro("TABLE_NAME"))
        Next

        ' Case-sensitive, as in ExisteColumna.
        Return Tablas.Contains(Tabla)

    End Function


    ' CUNCION PARA OBTENER EL TIPO DE DATOS DE CAMPOS EN LAS TABLAS DE LA BASE DE DATOS

    Public Function Tipo_de_Campo_BD(ByVal Tabla As String) As String

        'Objeto que representa un adaptador a la base de datos
        Dim Adaptador As OleDb.OleDbDataAdapter

        'Instanciamos objeto Table
        Dim TablaBD As New DataTable

        'Comando que retorna el tipo de dato que manejan los campos de la tabla MX01_PERSONAL
        Dim Sql As String = "SELECT DATA_TYPE FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = ? AND COLUMN_NAME = 'MX01_CODEMPLEADO'"

        'Adaptamos el objeto Adaptador al comando
        Adaptador = New OleDb.OleDbDataAdapter(Sql, Con)
        Adaptador.SelectCommand.Parameters.Add("@TABLE_NAME", Tabla)
        Adaptador.MissingSchemaAction = MissingSchemaAction.AddWithKey

        'llenamos la tabla con el contenido del resultado entragado por el comando
        Adaptador.Fill(TablaBD)

        Return TablaBD.Rows(0).Item(0)

    End Function

#End Region

End Class
