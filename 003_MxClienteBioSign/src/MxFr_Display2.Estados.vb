' Runs a timed key-entry marking mode alongside the sensor capture. Clicking the key picture opens
' the MxFr_MarcacionClave dialog over a new OleDb connection. If the dialog returns a person, the
' code stops capture, stamps the activation time, starts TimerControlClave, and passes that
' connection to Bloque_Inicial with FlagMarcaRut set. Each timer tick ends the mode once
' Lapso_ActivoClave seconds have passed, through Deshabilita_ModoClave.
Option Strict Off
Option Explicit On
Imports Microsoft.Win32
Imports System.Management
Imports OleDb
Imports System.Threading

Imports System.Security.Cryptography

Imports System.Drawing.Imaging
Imports System.Web
Imports System.Web.Mail

Imports System.Math
Imports VB = Microsoft.VisualBasic

Partial Public Class MxFr_Display2
    Inherits MxFr_Display3


    WithEvents TimerControlClave As System.Timers.Timer
    Private Lapso_ActivoClave As Long
    Private FechaHoraActivado As DateTime
    Private obx_FrmMarcacion As MxFr_MarcacionClave

    Public Enum Decision_Marca
        Marcacion_Inferior
        Marcacion_Superior
        Marcacion_Nula
    End Enum

    Public Enum Horarios_Marcacion
        Marcacion_Entrada
        Marcacion_Salida_Colacion
        Marcacion_Entrada_Colacion
        Marcacion_Salida
        Marcacion_Nula
    End Enum

    Public Enum Panel_Activo
        Panel_Botones
        Panel_Mensaje
    End Enum

    Public Sub Deshabilita_ModoClave()
        TimerControlClave.Enabled = False
        TimerControlClave.Stop()
        FlagMarcaRut = False
    End Sub

    Private Sub TimerControlClave_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        ' Example: with Lapso_ActivoClave at 30 and activation at 10:00:00, a tick at 10:00:31
        ' gives 31, so the mode ends, while a tick at 10:00:29 leaves it on.
        If DateDiff(DateInterval.Second, FechaHoraActivado, FechaHoraReal()) >= Lapso_ActivoClave Then
            Deshabilita_ModoClave()
            Apagate()
            oCaptura.FinalizaCaptura()
        End If
    End Sub

    Private Sub ptbMarcaClave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        FlagMarcaRut = False
        Apagate()
        ' While the dialog field is set, a click only brings that dialog to the front. The Finally
        ' block clears the field, so the next click builds a new dialog.
        If IsNothing(obx_FrmMarcacion) = True Then
            Dim CnxSQL As New OleDbConnection(strCon)
            CnxSQL.Open()
            obx_FrmMarcacion = New MxFr_MarcacionClave
            Try
                obx_FrmMarcacion.cnx_SQL = CnxSQL
                obx_FrmMarcacion.ShowDialog()
                ' A zero Id_Persona leaves key mode off, and the connection and dialog are simply
                ' released.
                If obx_FrmMarcacion.Id_Persona <> 0 Then
                    FlagMarcaRut = True
                    oCaptura.SensorActivado = False
                    oCaptura.FinalizaCaptura()
                    Muestrate_ModoNormal()
                    ' The time is stamped before the timer starts, so the first tick measures from
                    ' this moment.
                    FechaHoraActivado = FechaHoraReal()
                    TimerControlClave.Enabled = True
                    TimerControlClave.Start()
                    Bloque_Inicial(CnxSQL, FlagMarcaRut, obx_FrmMarcacion.Id_Persona)
                End If
            Finally
                ' This runs even if ShowDialog or Bloque_Inicial throws, and only after
                ' Bloque_Inicial has finished with the connection.
                CnxSQL.Dispose()
                CnxSQL = Nothing
                obx_FrmMarcacion.Dispose()
                obx_FrmMarcacion = Nothing
            End Try
        Else
            obx_FrmMarcacion.TopMost = True
        End If

    End Sub

    Private Sub mnuMarca_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Muestrate()
        oCaptura.InicializaCaptura()
    End Sub

    Public Structure SECURITY_ATTRIBUTES
        Private nLength As Integer
        Private lpSecurityDescriptor As Integer
        Private bInheritHandle As Integer
    End Structure

    ''' <summary>
    ''' The port of the display's CreateFile, over this display's SECURITY_ATTRIBUTES.
    ''' </summary>
    Private Declare Function CreateFile Lib "kernel32" Alias "CreateFileA" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByRef lpSecurityAttributes As SECURITY_ATTRIBUTES, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer

End Class
