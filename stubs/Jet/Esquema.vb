' Part of the Jet stand-in: creates a database file from SQL scripts, which is what the product's
' repair program and the central server do with their schemas.
Namespace Jet

    Public Module Esquema

        ''' <summary>
        ''' Creates the file if it does not exist and runs the scripts' statements (separated by
        ''' ";" at the end of a line; "--" starts a comment line).
        ''' </summary>
        Public Sub EjecutarScripts(ByVal Archivo As String, ByVal ParamArray Scripts As String())
            If Not File.Exists(Archivo) Then
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(Archivo)))
                File.WriteAllBytes(Archivo, New Byte() {})
            End If
            Using Conexion As New OleDb.OleDbConnection("Data Source=" & Archivo)
                Conexion.Open()
                For Each Script As String In Scripts
                    Dim Lineas = File.ReadAllLines(Script).Where(Function(l) Not l.TrimStart().StartsWith("--"))
                    For Each Sentencia As String In Regex.Split(String.Join(vbLf, Lineas), ";\s*\n")
                        If Sentencia.Trim().TrimEnd(";"c) <> "" Then
                            Call New OleDb.OleDbCommand(Sentencia.Trim().TrimEnd(";"c), Conexion).ExecuteNonQuery()
                        End If
                    Next
                Next
            End Using
        End Sub

    End Module

End Namespace
