' Stand-in for the Jet 4.0 OLE DB provider, which System.Data.OleDb reaches on Windows and which
' Mono lacks ("OleDb is not implemented"). It offers the OleDb members the client calls, with
' Jet's behaviour, over an SQLite file: the "Data Source" of the connection string names it, and
' Provider and the Jet options are read and ignored.
Namespace OleDb

    ''' <summary>
    ''' Only the Date member exists in this stub; its value 7 is the one OleDbType.Date has.
    ''' </summary>
    Public Enum OleDbType
        [Date] = 7
    End Enum

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
        Public Shared ReadOnly Columns As New Guid("c8b52214-5cf3-11ce-ade5-00aa0044773d")
    End Class

    Public Class OleDbConnection
        Implements IDisposable

        Public Property ConnectionString As String
        Friend Sqlite As SqliteConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal CadenaConexion As String)
            ConnectionString = CadenaConexion
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(Sqlite Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        ''' <summary>
        ''' Like Jet, a missing file is an error; other connections to the same file may be open
        ''' and wait up to 30 s for one another's locks.
        ''' </summary>
        Public Sub Open()
            If Sqlite IsNot Nothing Then Throw New InvalidOperationException("The connection is already Open.")
            ' A failure here, such as a missing file, surfaces as the SQLite provider's exception,
            ' not as the OleDbException that System.Data.OleDb raises.
            Dim Conexion As New SqliteConnection("Data Source=" & Archivo(ConnectionString) & ";FailIfMissing=True;Default Timeout=30")
            Conexion.Open()
            Sqlite = Conexion
        End Sub

        Public Sub Close()
            If Sqlite IsNot Nothing Then Sqlite.Dispose()
            Sqlite = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        ''' <summary>
        ''' On a closed connection this fails with a NullReferenceException, where System.Data.OleDb
        ''' throws InvalidOperationException.
        ''' </summary>
        Public Function BeginTransaction() As OleDbTransaction
            Return New OleDbTransaction(Sqlite.BeginTransaction())
        End Function

        ''' <summary>
        ''' Tables: TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, TABLE_TYPE, one row per user table.
        ''' Columns: the same first three and COLUMN_NAME. Restriction 2 is the table name, and for
        ''' Tables restriction 3 the type; names are given as the tables were created.
        ''' </summary>
        Public Function GetOleDbSchemaTable(ByVal Esquema As Guid, ByVal Restricciones As Object()) As DataTable
            ' This stub returns only these four columns and lists only user tables of type TABLE,
            ' whereas the Jet provider's schema rowsets carry further columns (TABLE_GUID,
            ' DESCRIPTION, DATE_CREATED, ORDINAL_POSITION, DATA_TYPE and more) and also list views
            ' and system tables.
            Dim Resultado As New DataTable(If(Esquema = OleDbSchemaGuid.Tables, "Tables", "Columns"))
            For Each Nombre As String In {"TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", If(Esquema = OleDbSchemaGuid.Tables, "TABLE_TYPE", "COLUMN_NAME")}
                Resultado.Columns.Add(Nombre, GetType(String))
            Next
            Dim Tabla As Object = If(Restricciones IsNot Nothing AndAlso Restricciones.Length > 2, Restricciones(2), Nothing)
            Dim Tipo As Object = If(Restricciones IsNot Nothing AndAlso Restricciones.Length > 3, Restricciones(3), Nothing)
            For Each Nombre As String In Estructura.Tablas(Sqlite)
                If Tabla IsNot Nothing AndAlso String.Compare(Nombre, CStr(Tabla), True) <> 0 Then Continue For
                If Esquema = OleDbSchemaGuid.Tables Then
                    If Tipo Is Nothing OrElse CStr(Tipo) = "TABLE" Then Resultado.Rows.Add(Nothing, Nothing, Nombre, "TABLE")
                Else
                    For Each Columna As Estructura.Columna In Estructura.Columnas(Sqlite, Nombre)
                        Resultado.Rows.Add(Nothing, Nothing, Nombre, Columna.Nombre)
                    Next
                End If
            Next
            Return Resultado
        End Function

        ''' <summary>
        ''' The file named by "Data Source=", with Windows separators turned into this machine's.
        ''' </summary>
        Friend Shared Function Archivo(ByVal CadenaConexion As String) As String
            Dim Encontrado As Match = Regex.Match(CadenaConexion, "Data Source\s*=\s*([^;]*)", RegexOptions.IgnoreCase)
            Return Encontrado.Groups(1).Value.Trim().Replace("\"c, Path.DirectorySeparatorChar)
        End Function

    End Class

    Public Class OleDbTransaction
        Friend Sqlite As SqliteTransaction

        Friend Sub New(ByVal Transaccion As SqliteTransaction)
            Sqlite = Transaccion
        End Sub

        Public Sub Commit()
            Sqlite.Commit()
        End Sub

        Public Sub Rollback()
            Sqlite.Rollback()
        End Sub
    End Class

    Public Class OleDbParameter
        Public Property ParameterName As String
        Public Property Value As Object
        Public Property OleDbType As OleDbType
        Public Property DbType As DbType = DbType.Object

        Public Sub New(ByVal Nombre As String, ByVal Tipo As OleDbType)
            ParameterName = Nombre
            OleDbType = Tipo
        End Sub

        Friend Sub New(ByVal Nombre As String, ByVal Valor As Object)
            ParameterName = Nombre
            Value = Valor
        End Sub

        ''' <summary>
        ''' The value as SQLite stores it: enums as their number, and dates, also a date written as
        ''' text (as Jet converts it into a date column), as dates.
        ''' </summary>
        Friend Function ValorSqlite() As Object
            If Value Is Nothing OrElse IsDBNull(Value) Then Return DBNull.Value
            If TypeOf Value Is [Enum] Then Return Convert.ToInt64(Value)
            Dim Fecha As Date
            If TypeOf Value Is String AndAlso (OleDbType = OleDbType.Date OrElse DbType = DbType.Date OrElse
                    Date.TryParseExact(CStr(Value), {"dd/MM/yyyy HH:mm:ss", "dd/MM/yyyy H:mm:ss", "dd/MM/yyyy"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Fecha)) Then
                If Fecha = Nothing Then Fecha = CDate(Value)
                Return If(DbType = DbType.Date, Fecha.Date, Fecha)
            End If
            If DbType = DbType.Date Then Return CDate(Value).Date
            Return Value
        End Function
    End Class

    Public Class OleDbParameterCollection
        Inherits List(Of OleDbParameter)

        Public Overloads Function Add(ByVal Nombre As String, ByVal Valor As Object) As OleDbParameter
            Return Add(New OleDbParameter(Nombre, Valor))
        End Function

        Public Overloads Function Add(ByVal Parametro As OleDbParameter) As OleDbParameter
            MyBase.Add(Parametro)
            Return Parametro
        End Function
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Public Property CommandText As String
        Public Property Connection As OleDbConnection
        Public Property Transaction As OleDbTransaction
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New(ByVal Sql As String, ByVal Conexion As OleDbConnection)
            CommandText = Sql
            Connection = Conexion
        End Sub

        Public Sub New(ByVal Sql As String, ByVal Conexion As OleDbConnection, ByVal Transaccion As OleDbTransaction)
            Me.New(Sql, Conexion)
            Transaction = Transaccion
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Dim Alter As Match = Regex.Match(CommandText, "^\s*ALTER\s+TABLE\s+\[?(\w+)\]?\s+ALTER\s+COLUMN\s+\[?(\w+)\]?\s+(.+?)[\s;]*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Alter.Success Then
                Estructura.AlterarColumna(Abierta(), Alter.Groups(1).Value, Alter.Groups(2).Value, Alter.Groups(3).Value)
                Return 0
            End If
            Using Comando As SqliteCommand = Preparar()
                Return Comando.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(Preparar().ExecuteReader())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ''' <summary>
        ''' The SQLite command: "?" parameters bound by position (the names are ignored, as in
        ''' OleDb), and "select @@Identity" as the last autonumber of this connection.
        ''' </summary>
        Friend Function Preparar() As SqliteCommand
            Dim Sql As String = Regex.Replace(CommandText, "^\s*select\s+@@identity\s*;?\s*$", "SELECT last_insert_rowid()", RegexOptions.IgnoreCase)
            Dim Comando As New SqliteCommand(Sql, Abierta())
            If Transaction IsNot Nothing Then Comando.Transaction = Transaction.Sqlite
            For Each Parametro As OleDbParameter In Parameters
                Comando.Parameters.Add(New SqliteParameter() With {.Value = Parametro.ValorSqlite()})
            Next
            Return Comando
        End Function

        Private Function Abierta() As SqliteConnection
            If Connection Is Nothing OrElse Connection.Sqlite Is Nothing Then Throw New InvalidOperationException("The command requires an open and available Connection.")
            Return Connection.Sqlite
        End Function
    End Class

    Public Class OleDbDataReader
        Implements IDisposable

        Friend Lector As SqliteDataReader

        Friend Sub New(ByVal Lector As SqliteDataReader)
            Me.Lector = Lector
        End Sub

        Public Function Read() As Boolean
            Return Lector.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal Indice As Integer) As Object
            Get
                Return Lector.GetValue(Indice)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Nombre As String) As Object
            Get
                Return Lector.GetValue(Lector.GetOrdinal(Nombre))
            End Get
        End Property

        Public Sub Close()
            Lector.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable

        Public Property SelectCommand As OleDbCommand
        Public Property MissingSchemaAction As MissingSchemaAction = MissingSchemaAction.Add
        Friend Constructor As OleDbCommandBuilder

        Public Sub New(ByVal Sql As String, ByVal Conexion As OleDbConnection)
            SelectCommand = New OleDbCommand(Sql, Conexion)
        End Sub

        Public Function Fill(ByVal Datos As DataSet, ByVal Tabla As String) As Integer
            If Not Datos.Tables.Contains(Tabla) Then Datos.Tables.Add(Tabla)
            Return Llenar(Datos.Tables(Tabla), True)
        End Function

        Public Function Fill(ByVal Tabla As DataTable) As Integer
            Return Llenar(Tabla, True)
        End Function

        ''' <summary>
        ''' The SchemaType argument is ignored, and only the key, autonumber and text length get
        ''' set, while OleDbDataAdapter.FillSchema also sets AllowDBNull, ReadOnly and Unique.
        ''' </summary>
        Public Function FillSchema(ByVal Tabla As DataTable, ByVal Tipo As SchemaType) As DataTable
            Llenar(Tabla, False)
            Return Tabla
        End Function

        ''' <summary>
        ''' Writes the added, changed and deleted rows, with the commands that the command
        ''' builder makes: autonumber columns are left out, and rows are found by their key.
        ''' </summary>
        Public Function Update(ByVal Datos As DataSet, ByVal NombreTabla As String) As Integer
            Dim Tabla As DataTable = Datos.Tables(NombreTabla)
            Dim Origen As String = TablaOrigen()
            If Constructor Is Nothing OrElse Origen Is Nothing Then Throw New InvalidOperationException("Update requires a valid InsertCommand and UpdateCommand.")
            Dim Conexion As OleDbConnection = SelectCommand.Connection
            Dim Cerrada As Boolean = Conexion.State = ConnectionState.Closed
            If Cerrada Then Conexion.Open()
            Try
                Dim Columnas As List(Of Estructura.Columna) = Estructura.Columnas(Conexion.Sqlite, Origen)
                Dim Claves = Columnas.Where(Function(c) c.Clave).ToList()
                Dim Escritas = Columnas.Where(Function(c) Not c.Autonumerico AndAlso Tabla.Columns.Contains(c.Nombre)).ToList()
                Dim Cuenta As Integer = 0
                For Each Fila As DataRow In Tabla.Rows
                    If Fila.RowState = DataRowState.Unchanged Then Continue For
                    Dim Comando As OleDbCommand
                    If Fila.RowState = DataRowState.Added Then
                        Comando = New OleDbCommand("INSERT INTO [" & Origen & "] (" & String.Join(",", Escritas.Select(Function(c) "[" & c.Nombre & "]")) & ") VALUES (" & String.Join(",", Escritas.Select(Function(c) "?")) & ")", Conexion)
                        For Each Columna In Escritas
                            Comando.Parameters.Add(Columna.Nombre, Fila(Columna.Nombre))
                        Next
                    Else
                        If Claves.Count = 0 Then Throw New InvalidOperationException("Dynamic SQL generation is not supported against a SelectCommand that does not return any key column information.")
                        ' Rows are matched by key alone, so a row changed since it was read is
                        ' overwritten or deleted, and Cuenta counts a row even when no record
                        ' matched. The OleDbCommandBuilder compares the original values of all
                        ' searchable columns, and Update throws DBConcurrencyException when a
                        ' command affects no row.
                        Dim Donde As String = " WHERE " & String.Join(" AND ", Claves.Select(Function(c) "[" & c.Nombre & "]=?"))
                        If Fila.RowState = DataRowState.Deleted Then
                            Comando = New OleDbCommand("DELETE FROM [" & Origen & "]" & Donde, Conexion)
                        Else
                            Comando = New OleDbCommand("UPDATE [" & Origen & "] SET " & String.Join(",", Escritas.Select(Function(c) "[" & c.Nombre & "]=?")) & Donde, Conexion)
                            For Each Columna In Escritas
                                Comando.Parameters.Add(Columna.Nombre, Fila(Columna.Nombre))
                            Next
                        End If
                        For Each Columna In Claves
                            Comando.Parameters.Add(Columna.Nombre, Fila(Columna.Nombre, DataRowVersion.Original))
                        Next
                    End If
                    Comando.ExecuteNonQuery()
                    Cuenta += 1
                Next
                Tabla.AcceptChanges()
                Return Cuenta
            Finally
                If Cerrada Then Conexion.Close()
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ''' <summary>
        ''' Like Jet's Fill, opens and closes a closed connection. AddWithKey (and FillSchema)
        ''' brings the key, the autonumber and the text sizes of a single-table select.
        ''' </summary>
        Private Function Llenar(ByVal Tabla As DataTable, ByVal ConFilas As Boolean) As Integer
            Dim Conexion As OleDbConnection = SelectCommand.Connection
            Dim Cerrada As Boolean = Conexion.State = ConnectionState.Closed
            If Cerrada Then Conexion.Open()
            Dim Cuenta As Integer = 0
            Try
                Using Lector As OleDbDataReader = SelectCommand.ExecuteReader()
                    For i As Integer = 0 To Lector.Lector.FieldCount - 1
                        If Not Tabla.Columns.Contains(Lector.Lector.GetName(i)) Then Tabla.Columns.Add(Lector.Lector.GetName(i), Lector.Lector.GetFieldType(i))
                    Next
                    If Not ConFilas OrElse MissingSchemaAction = MissingSchemaAction.AddWithKey Then AplicarClaves(Tabla, Conexion)
                    ' Every row read is added as a new row, so on a table that already has a
                    ' primary key a repeated row raises a constraint error, whereas
                    ' OleDbDataAdapter.Fill merges it into the existing row.
                    While ConFilas AndAlso Lector.Read()
                        Dim Fila As DataRow = Tabla.NewRow()
                        For i As Integer = 0 To Lector.Lector.FieldCount - 1
                            Fila(Lector.Lector.GetName(i)) = Lector(i)
                        Next
                        Tabla.Rows.Add(Fila)
                        Cuenta += 1
                    End While
                End Using
                ' AcceptChanges runs on the whole table here, so pending changes in rows that were
                ' there before the Fill are accepted too; the real Fill accepts only the rows it
                ' loads.
                Tabla.AcceptChanges()
            Finally
                If Cerrada Then Conexion.Close()
            End Try
            Return Cuenta
        End Function

        Private Sub AplicarClaves(ByVal Tabla As DataTable, ByVal Conexion As OleDbConnection)
            Dim Origen As String = TablaOrigen()
            If Origen Is Nothing Then Exit Sub
            Dim Claves As New List(Of DataColumn)
            For Each Columna As Estructura.Columna In Estructura.Columnas(Conexion.Sqlite, Origen)
                If Not Tabla.Columns.Contains(Columna.Nombre) Then Continue For
                Dim Dato As DataColumn = Tabla.Columns(Columna.Nombre)
                If Columna.Clave Then Claves.Add(Dato)
                If Columna.Autonumerico Then Dato.AutoIncrement = True
                If Dato.DataType Is GetType(String) AndAlso Columna.Largo > 0 Then Dato.MaxLength = Columna.Largo
            Next
            If Claves.Count > 0 AndAlso Tabla.PrimaryKey.Length = 0 Then Tabla.PrimaryKey = Claves.ToArray()
        End Sub

        ''' <summary>
        ''' The table of a select that reads a single one, Nothing for joins and lists.
        ''' </summary>
        Private Function TablaOrigen() As String
            Dim Encontrado As Match = Regex.Match(SelectCommand.CommandText, "\bFROM\s+\[?(\w+)\]?(\s+(WHERE|ORDER)\b.*)?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Return If(Encontrado.Success, Encontrado.Groups(1).Value, Nothing)
        End Function
    End Class

    Public Class OleDbCommandBuilder
        Public Sub New(ByVal Adaptador As OleDbDataAdapter)
            Adaptador.Constructor = Me
        End Sub
    End Class

    ''' <summary>
    ''' The table definitions that Jet keeps and SQLite spreads over sqlite_master and
    ''' table_info, and the ALTER COLUMN that SQLite lacks.
    ''' </summary>
    Friend Class Estructura

        Friend Class Columna
            Public Nombre As String
            Public Tipo As String
            Public Clave As Boolean
            Public Autonumerico As Boolean
            Public Largo As Integer
            Public NoNulo As Boolean
            Public Defecto As Object
        End Class

        Friend Shared Function Tablas(ByVal Conexion As SqliteConnection) As List(Of String)
            Dim Lista As New List(Of String)
            Using Comando As New SqliteCommand("SELECT name FROM sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite_%' ORDER BY name", Conexion)
                Using Lector As SqliteDataReader = Comando.ExecuteReader()
                    While Lector.Read()
                        Lista.Add(Lector.GetString(0))
                    End While
                End Using
            End Using
            Return Lista
        End Function

        Friend Shared Function Columnas(ByVal Conexion As SqliteConnection, ByVal Tabla As String) As List(Of Columna)
            Dim Lista As New List(Of Columna)
            Dim Definicion As String
            Using Comando As New SqliteCommand("SELECT sql FROM sqlite_master WHERE type='table' AND name=?", Conexion)
                Comando.Parameters.Add(New SqliteParameter() With {.Value = Tabla})
                Definicion = CStr(If(Comando.ExecuteScalar(), ""))
            End Using
            Using Comando As New SqliteCommand("PRAGMA table_info([" & Tabla & "])", Conexion)
                Using Lector As SqliteDataReader = Comando.ExecuteReader()
                    While Lector.Read()
                        Dim Nueva As New Columna With {.Nombre = CStr(Lector("name")), .Tipo = CStr(Lector("type")), .Clave = CLng(Lector("pk")) > 0, .NoNulo = CLng(Lector("notnull")) <> 0, .Defecto = Lector("dflt_value")}
                        Nueva.Autonumerico = Nueva.Clave AndAlso Definicion.ToUpper().Contains("AUTOINCREMENT")
                        Dim Largo As Match = Regex.Match(Nueva.Tipo, "^\s*(TEXT|VARCHAR|CHAR)\s*\(\s*(\d+)", RegexOptions.IgnoreCase)
                        If Largo.Success Then Nueva.Largo = CInt(Largo.Groups(2).Value)
                        Lista.Add(Nueva)
                    End While
                End Using
            End Using
            Return Lista
        End Function

        ''' <summary>
        ''' Rebuilds the table with the column's new type, keeping its rows.
        ''' </summary>
        Friend Shared Sub AlterarColumna(ByVal Conexion As SqliteConnection, ByVal Tabla As String, ByVal Nombre As String, ByVal Tipo As String)
            Dim Lista As List(Of Columna) = Columnas(Conexion, Tabla)
            Dim Claves = Lista.Where(Function(c) c.Clave).ToList()
            Dim Partes As New List(Of String)
            For Each Columna In Lista
                Dim Parte As String = "[" & Columna.Nombre & "] " & If(String.Compare(Columna.Nombre, Nombre, True) = 0, Tipo, Columna.Tipo)
                If Columna.NoNulo Then Parte &= " NOT NULL"
                If Not IsDBNull(Columna.Defecto) Then Parte &= " DEFAULT " & CStr(Columna.Defecto)
                If Claves.Count = 1 AndAlso Columna.Clave Then Parte &= " PRIMARY KEY" & If(Columna.Autonumerico, " AUTOINCREMENT", "")
                Partes.Add(Parte)
            Next
            If Claves.Count > 1 Then Partes.Add("PRIMARY KEY (" & String.Join(",", Claves.Select(Function(c) "[" & c.Nombre & "]")) & ")")
            Using Transaccion As SqliteTransaction = Conexion.BeginTransaction()
                For Each Sql As String In {"CREATE TABLE [" & Tabla & "_ALTER] (" & String.Join(", ", Partes) & ")",
                                           "INSERT INTO [" & Tabla & "_ALTER] SELECT * FROM [" & Tabla & "]",
                                           "DROP TABLE [" & Tabla & "]",
                                           "ALTER TABLE [" & Tabla & "_ALTER] RENAME TO [" & Tabla & "]"}
                    Using Comando As New SqliteCommand(Sql, Conexion, Transaccion)
                        Comando.ExecuteNonQuery()
                    End Using
                Next
                Transaccion.Commit()
            End Using
        End Sub

    End Class

End Namespace
