Imports OleDb

''' <summary>
''' The initial status screen: checks the connection with the server and takes the server's date
''' as the program's clock (FechaHoraInicioApp, TiempoMsSysOp), then closes itself. Without a
''' server the machine's clock is used (FechaHoraServer False).
''' </summary>
Public Class MxFr_ValidaStatusInicial

    ''' <summary>
    ''' The configuration file's path.
    ''' </summary>
    Public confXML As String

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub MxFr_ValidaStatusInicial_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        TimerValidar.Start()
    End Sub

    Private Sub TimerValidar_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerValidar.Tick
        TimerValidar.Stop()
        Dim FechaServidor As Date = New MxUpdateBioSign.MxFc_Update(NumPunto, PassCliente).TraerFechaServidor(confXML)
        FechaHoraServer = FechaServidor <> Nothing
        FechaHoraInicioApp = If(FechaHoraServer, FechaServidor, Now)
        TiempoMsSysOp = Environment.TickCount
        If FechaHoraServer Then
            lblEstado.Text = "Conexión con el servidor validada."
            Try
                Using Conexion As New OleDbConnection(strCon)
                    Conexion.Open()
                    MxMd_BD.Ejecutar(Conexion, "UPDATE MX02_PUNTO SET MX02_FHVERIFICACION=?", FechaHoraInicioApp)
                End Using
            Catch ex As Exception
                EscribirLogAux(DirLog, "No se pudo registrar la verificacion: " & ex.Message, 1)
            End Try
        Else
            lblEstado.Text = "Sin conexión con el servidor."
        End If
        lblEstado.Refresh()
        Close()
    End Sub

End Class
