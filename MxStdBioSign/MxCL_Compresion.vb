Imports System.IO.Compression

Namespace MxStdBioSign

    ''' <summary>
    ''' Data sets travel between the point and the server as the GZip of their XML with the schema,
    ''' so column types (dates, bytes) survive the trip.
    ''' </summary>
    Public Class MxCL_Compresion

        Public Shared Function CompressDataSet(ByVal Datos As DataSet) As Byte()
            Using Salida As New MemoryStream
                Using Comprimido As New GZipStream(Salida, CompressionMode.Compress)
                    Datos.WriteXml(Comprimido, XmlWriteMode.WriteSchema)
                End Using
                Return Salida.ToArray()
            End Using
        End Function

        Public Shared Function DecompressDataSet(ByVal Datos As Byte()) As DataSet
            Dim Resultado As New DataSet
            Using Comprimido As New GZipStream(New MemoryStream(Datos), CompressionMode.Decompress)
                Resultado.ReadXml(Comprimido, XmlReadMode.ReadSchema)
            End Using
            Return Resultado
        End Function

    End Class

End Namespace
