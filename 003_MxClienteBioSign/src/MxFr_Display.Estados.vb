Option Strict Off
Option Explicit On

Imports PrilaVia
Imports System.Threading

Partial Public Class MxFr_Display
    Inherits MxFr_Display3


#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Sequential layout keeps the three Integer fields in their declared order when the structure
    ''' is marshalled to native code.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
    Public Structure SECURITY_ATTRIBUTES
        Private nLength As Integer
        Private lpSecurityDescriptor As Integer
        Private bInheritHandle As Integer
    End Structure


#End Region

    ''' <summary>
    ''' Started after a successful code marking and stopped by Deshabilita_ModoClave.
    ''' </summary>
    Private WithEvents TimerControlClave As Timers.Timer

    Public Enum Decision_Marca
        Marcacion_Inferior = 0
        Marcacion_Superior = 1
        Marcacion_Nula = 2
    End Enum

    Public Enum Horarios_Marcacion


        Marcacion_Entrada = 0
        Marcacion_Salida_Colacion = 1
        Marcacion_Entrada_Colacion = 2
        Marcacion_Salida = 3
        Marcacion_Nula = 4

    End Enum

    Public Enum Panel_Activo
        Panel_Botones = 0
        Panel_Mensaje = 1
    End Enum

    Private FechaHoraActivado As DateTime

    ''' <summary>
    ''' Nothing means no code dialog is open, and the Finally block resets it, so the next click
    ''' creates a fresh dialog.
    ''' </summary>
    Private obx_FrmMarcacion As MxFr_MarcacionClave

    Private Sub ptbMarcaClave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        FlagMarcaRut = False
        Apagate()

        If IsNothing(obx_FrmMarcacion) Then
            Dim cnx As New OleDb.OleDbConnection(strCon)
            cnx.Open()


            obx_FrmMarcacion = New MxFr_MarcacionClave
            Try
                obx_FrmMarcacion.cnx_SQL = cnx
                obx_FrmMarcacion.ShowDialog()

                ' A zero Id_Persona means no one marked, so the display stays hidden and
                ' fingerprint capture is left untouched.
                If obx_FrmMarcacion.Id_Persona <> 0 Then ' Se Desconecto el Lector y Marco correctamente
                    FlagMarcaRut = True
                    oCaptura.SensorActivado = False
                    oCaptura.FinalizaCaptura()
                    Muestrate_ModoNormal()
                    ' The code-mode start time comes from FechaHoraReal, the same clock the
                    ' display shows.
                    FechaHoraActivado = FechaHoraReal()
                    TimerControlClave.Enabled = True ' Con este método controlamos si estuvo activo sin realizar Marcas.
                    TimerControlClave.Start()
                    Bloque_Inicial(cnx, FlagMarcaRut, obx_FrmMarcacion.Id_Persona)
                End If
            Finally

                ' This runs even if Bloque_Inicial throws, so the connection opened for this
                ' dialog never outlives the click.
                cnx.Dispose()
                cnx = Nothing
                obx_FrmMarcacion.Dispose()
                obx_FrmMarcacion = Nothing
            End Try
        Else ' Ya Fue llamado
            obx_FrmMarcacion.TopMost = True 'Para hacerlo el FOCUS
        End If

    End Sub

End Class
