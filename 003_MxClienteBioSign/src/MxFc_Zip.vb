Imports System.IO
Imports System.IO.Compression

''' <summary>
''' Zip files of the client: the update package and the log sent to the server.
''' </summary>
Module MxFc_Zip

    ''' <summary>
    ''' Unpacks DirWork\Update\&lt;version&gt;\Zip\SetupBioSign.zip into that Zip folder, over
    ''' what is there. The two flags keep the callers' form and change nothing.
    ''' </summary>
    Public Sub Descomprimir(ByVal Version As String, ByVal DirWork As String, ByVal Opcion1 As Boolean, ByVal Opcion2 As Boolean)
        Dim Carpeta As String = Path.Combine(DirWork, "Update", Version, "Zip")
        Using Paquete As ZipArchive = ZipFile.OpenRead(Path.Combine(Carpeta, "SetupBioSign.zip"))
            For Each Entrada As ZipArchiveEntry In Paquete.Entries
                If Entrada.Name <> "" Then Entrada.ExtractToFile(Path.Combine(Carpeta, Entrada.Name), True)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The bytes of a zip holding the file.
    ''' </summary>
    Public Function ComprimirArchivo(ByVal Archivo As String) As Byte()
        Using Salida As New MemoryStream
            Using Paquete As New ZipArchive(Salida, ZipArchiveMode.Create)
                Using Destino As Stream = Paquete.CreateEntry(Path.GetFileName(Archivo)).Open(), Origen As New FileStream(Archivo, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    Origen.CopyTo(Destino)
                End Using
            End Using
            Return Salida.ToArray()
        End Using
    End Function

End Module

Module MxMd_Zip

    ''' <summary>
    ''' Writes the only entry of the zip file Zip to Archivo.
    ''' </summary>
    Public Sub DescomprimirArchivo(ByVal Zip As String, ByVal Archivo As String)
        Using Paquete As ZipArchive = ZipFile.OpenRead(Zip)
            Paquete.Entries(0).ExtractToFile(Archivo, True)
        End Using
    End Sub

End Module
