Imports MxStdBioSign

Namespace MxUpdateBioSign

    ''' <summary>
    ''' The server's date and the live update: the newest published version is written to
    ''' NEWVERSION, and a version newer than the one configured has its package stored as
    ''' Update\&lt;version&gt;\SetupBioSign.bio under the working folder.
    ''' </summary>
    Public Class MxFc_Update

        Private Const Protocolo As String = "https://"
        Private Const UrlServicio As String = "/WebService/MxWs_Actualizacion.asmx"
        Private IdPunto As String
        Private PassPunto As String

        Public Sub New(ByVal IdPunto As String, ByVal PassPunto As String)
            Me.IdPunto = IdPunto
            Me.PassPunto = PassPunto
        End Sub

        ''' <summary>
        ''' The date of the first configured server that answers; Nothing when none does.
        ''' </summary>
        Public Function TraerFechaServidor(ByVal FileConf As String) As Date
            Dim Servicio As New MxWs_Actualizacion
            For Each Host As String In New MxCL_ConfXML(FileConf).HttpColeccion
                Try
                    Servicio.Url = Protocolo & Host & UrlServicio
                    Return Servicio.TraerFechaServidor()
                Catch ex As Exception
                End Try
            Next
            Return Nothing
        End Function

        Public Sub LiveUpdate(ByVal DirWork As String, ByVal FileConf As String)
            Dim Conf As New MxCL_ConfXML(FileConf)
            Dim Servicio As New MxWs_Actualizacion
            For Each Host As String In Conf.HttpColeccion
                Servicio.Url = Protocolo & Host & UrlServicio
                Dim Version As String
                Try
                    Version = Servicio.TraerUltimaVersion(IdPunto, PassPunto)
                Catch ex As Exception
                    Continue For
                End Try
                If Version = "" OrElse Not EsMasNueva(Version, Conf.VersionUpgrade) Then Exit Sub
                Dim Carpeta As String = Path.Combine(DirWork, "Update", Version)
                Directory.CreateDirectory(Carpeta)
                File.WriteAllBytes(Path.Combine(Carpeta, "SetupBioSign.bio"), Servicio.TraerPaquete(Version, IdPunto, PassPunto))
                Conf.GrabaValoresXML(FileConf, "NEWVERSION", Version)
                Exit Sub
            Next
        End Sub

        Private Shared Function EsMasNueva(ByVal Version As String, ByVal Actual As String) As Boolean
            Dim Nueva, Vigente As Version
            If Not System.Version.TryParse(Version, Nueva) Then Return False
            If Not System.Version.TryParse(Actual, Vigente) Then Return True
            Return Nueva > Vigente
        End Function

    End Class

End Namespace
