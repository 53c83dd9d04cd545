Imports OleDb
Imports System.Threading

''' <summary>
''' Uploads each new or changed punch right away, in the background, through part 001's upload.
''' FlagMiniSincronizando is up while it works, so the periodic sync does not run meanwhile; a
''' punch that does not get through stays pending (no ID_SERVIDOR) for the periodic upload.
''' </summary>
Public Class MxCl_MiniSincronizador

    Private Cola As New Queue

    Public Sub Agregar_RegaCola(ByVal IdRegEvento As Long)
        SyncLock Cola
            Cola.Enqueue(IdRegEvento)
        End SyncLock
        ThreadPool.QueueUserWorkItem(AddressOf Subir)
    End Sub

    Private Sub Subir(ByVal Estado As Object)
        SyncLock Me
            Dim Ids As New List(Of String)
            SyncLock Cola
                While Cola.Count > 0
                    Ids.Add(CStr(Cola.Dequeue()))
                End While
            End SyncLock
            If Ids.Count = 0 Then Exit Sub
            FlagMiniSincronizando = True
            Try
                Using Conexion As New OleDbConnection(strCon)
                    Conexion.Open()
                    Call New MxSincronizacion.MxCL_Sincronizacion(NumPunto, PassCliente).SincronizacionSubida(Conexion, New MxStdBioSign.MxCL_ConfXML(FileConf), String.Join(",", Ids))
                End Using
            Catch ex As Exception
                EscribirLogAux(DirLog, "Error en la subida inmediata de marcaciones: " & ex.Message, 1)
            Finally
                FlagMiniSincronizando = False
            End Try
        End SyncLock
    End Sub

End Class
