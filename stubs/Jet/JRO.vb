' Stand-in for JRO (Microsoft Jet and Replication Objects), the COM library that compacts an
' Access file; here the file is SQLite, which VACUUM INTO compacts.
Imports OleDb

Namespace JRO

    Public Class JetEngine

        ''' <summary>
        ''' Writes a compacted copy of the source database to the destination, which must not
        ''' exist yet.
        ''' </summary>
        Public Sub CompactDatabase(ByVal Origen As String, ByVal Destino As String)
            Dim Archivo As String = OleDbConnection.Archivo(Destino)
            If File.Exists(Archivo) Then Throw New IOException("Database already exists: " & Archivo)
            Using Conexion As New OleDbConnection(Origen)
                Conexion.Open()
                Using Comando As New SqliteCommand("VACUUM INTO ?", Conexion.Sqlite)
                    Comando.Parameters.Add(New SqliteParameter() With {.Value = Archivo})
                    Comando.ExecuteNonQuery()
                End Using
            End Using
        End Sub

    End Class

End Namespace
