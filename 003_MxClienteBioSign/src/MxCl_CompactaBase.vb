' Compacts the Jet database into a temporary file, keeps a backup of the uncompacted original,
' then puts the compacted copy in the original's place, logging each stage. CompactarBase runs
' three stages in order. Each stage is gated by Boolean flags set by the earlier ones, so the
' original file is deleted only after both the compacted copy and the backup exist. The private
' Compacta wraps the Jet compaction call and turns any exception into False. BorradoRegistros
' opens one OLE DB connection and shares it between two record objects.
Imports System.IO
Imports Microsoft.Office.Interop
Imports MxStdBioSign

Public Class MxCl_CompactaBase
    Public Sub New()
    End Sub

    Public Sub CompactarBase()
        ' The side files get a suffix appended, e.g. data.mdb gives data.mdb.BAK and data.mdb.TMP,
        ' so each run overwrites the previous run's files.
        Dim FileBACK As String = Mx_Def_Generales.FileBD + ".BAK"
        Dim FileTMP As String = Mx_Def_Generales.FileBD + ".TMP"

        Dim confXML As New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
        confXML.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
        confXML.EscribirLog(Mx_Def_Generales.DirLog, "Se inicio el Proceso de Respaldo y Compactación de Base de Datos", 1)

        ' The flags start False, so a skipped stage counts as failed and blocks every later stage
        ' and the success message.
        Dim CompactaOk As Boolean
        Dim CopiaRespOk As Boolean
        Dim EliminoOrigenOk As Boolean

        'Compactación de la Base de Datos en un archivo Temporal
        Try
            ' Jet compaction writes to a new file, so a TMP left by an earlier failed run is
            ' removed first.
            If File.Exists(FileTMP) Then
                File.Delete(FileTMP)
            End If

            If Not Compacta(Mx_Def_Generales.FileBD, FileTMP, Mx_Def_Generales.PassBD) Then Throw New IOException("No se pudo compactar " & Mx_Def_Generales.FileBD)
            confXML.EscribirLog(Mx_Def_Generales.DirLog, "Se Compacto la Base de Datos en archivo TEMPORAL(TMP)", 1)

            CompactaOk = True

        Catch ex As Exception
            confXML.EscribirLog(Mx_Def_Generales.DirLog, "Error al Compactar Base de Datos - Interno", 1)
            confXML.EscribirLog(Mx_Def_Generales.DirLog, "Error: " + ex.Message, 1)
            CompactaOk = False
        End Try

        'Respaldo una Copia de la Base de Datos
        If CompactaOk Then
            Try
                If File.Exists(FileBACK) Then
                    File.Delete(FileBACK)
                End If

                ' The backup is taken from the uncompacted original, and only after compaction
                ' into TMP succeeded.
                File.Copy(Mx_Def_Generales.FileBD, FileBACK)
                CopiaRespOk = True
                confXML.EscribirLog(Mx_Def_Generales.DirLog, "Se Respaldo Localmente la Base de Datos", 1)

            Catch ex As Exception
                confXML.EscribirLog(Mx_Def_Generales.DirLog, "Error al respaldar Base de Datos Local - Interno", 1)
                confXML.EscribirLog(Mx_Def_Generales.DirLog, "Error: " + ex.Message, 1)
                CopiaRespOk = False
            End Try
        End If

        'Elimino Base de Datos Original y copio la Compactada y elimino temporal
        If CompactaOk And CopiaRespOk Then
            Try
                ' Once this delete runs, the only copies of the data are TMP and the .BAK from the
                ' previous stage until the copy below finishes.
                If File.Exists(Mx_Def_Generales.FileBD) Then
                    File.Delete(Mx_Def_Generales.FileBD)
                End If

                File.Copy(FileTMP, Mx_Def_Generales.FileBD)
                File.Delete(FileTMP)

                EliminoOrigenOk = True
                confXML.EscribirLog(Mx_Def_Generales.DirLog, "Se reemplazo base de datos original por temporal", 1)

            Catch ex As Exception
                confXML.EscribirLog(Mx_Def_Generales.DirLog, "Error al reemplazar Base de Datos Local por temporal", 1)
                confXML.EscribirLog(Mx_Def_Generales.DirLog, "Error: " + ex.Message, 1)
                EliminoOrigenOk = False
            End Try
        End If

        If CompactaOk And CopiaRespOk And EliminoOrigenOk Then
            confXML.EscribirLog(Mx_Def_Generales.DirLog, "Se completo satisfactoriamente el proceso de respaldo y compactación", 1)
        Else
            confXML.EscribirLog(Mx_Def_Generales.DirLog, "Se presentaron errores el proceso de respaldo y compactación", 1)
        End If

    End Sub

    ''' <summary>
    ''' Returns True once the Jet engine has written the compacted copy to FileDest, and False on
    ''' any exception, which CompactarBase rethrows as an IOException so it can log it.
    ''' </summary>
    Private Function Compacta(ByVal FileOrigen As String, ByVal FileDest As String, ByVal Password As String) As Boolean
        Try
            Dim JetEngine As New JRO.JetEngine
            JetEngine.CompactDatabase("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + FileOrigen + ";Jet OLEDB:Database Password=" + Mx_Def_Generales.PassBD + ";", _
            "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + FileDest + ";Jet OLEDB:Engine Type=5;Jet OLEDB:Database Password=" + Password + ";")

            JetEngine = Nothing
            Compacta = True
        Catch ex As Exception
            Compacta = False
        End Try
    End Function

    Public Sub BorradoRegistros()
        Dim xConex As New oledb.OleDbConnection
        xConex.ConnectionString = Mx_Def_Generales.strCon
        xConex.Open()

        ' The time is read once and passed to both calls, so both act relative to the same moment;
        ' the connection is closed only after both return.
        Dim FechaHora As DateTime = Mx_Def_Generales.FechaHoraReal()

        Dim xAT As MxCl_AsignacionTurnos
        Dim xRE As New MxCl_RegEventos(xConex)
        xAT = New MxCl_AsignacionTurnos(xConex)

        xAT.Elimina_AsigTurno_Antiguos(FechaHora)
        xRE.Elimina_RegEventos_Antiguos(FechaHora)

        xAT = Nothing
        xRE = Nothing

        xConex.Close()
        xConex = Nothing
    End Sub


End Class
