Imports System.IO

''' <summary>
''' The Excel exports the program leaves in its Excel folder.
''' </summary>
Public Class MxCl_Excel

    ''' <summary>
    ''' Deletes the exports of earlier days.
    ''' </summary>
    Public Sub limpiar_excels()
        Dim Carpeta As String = Path.Combine(DirWork, "Excel")
        If Not Directory.Exists(Carpeta) Then Exit Sub
        For Each Archivo As String In Directory.GetFiles(Carpeta, "*.xls")
            If File.GetLastWriteTime(Archivo).Date < Today Then
                File.SetAttributes(Archivo, FileAttributes.Normal)
                File.Delete(Archivo)
            End If
        Next
    End Sub

End Class
