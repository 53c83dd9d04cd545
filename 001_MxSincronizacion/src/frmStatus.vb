''' <summary>
''' Shows a small progress window in the lower-right corner of the screen's working area. MaxRange
''' must be set before Load, which copies it into the bar's Maximum. Callers then set StatRange and
''' call UpdateBar.
''' </summary>
Public Class frmStatus

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    Public Event Sincronizar()

    ''' <summary>
    ''' Interval is 10,000 ms. Muestrate enables it, and Apagate, which also runs when the form is
    ''' closing, disables it.
    ''' </summary>
    Private TimerHora As New System.Timers.Timer(10000)
    Public MaxRange As Long = 0
    Public StatRange As Long = 0


    Private Sub frmStatus_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.SetBounds(Screen.GetWorkingArea(Me).Width - Me.Width, Screen.GetWorkingArea(Me).Height - Me.Height, Me.Width, Me.Height)
        Me.pbarStatus.Maximum = MaxRange
        Me.pbarStatus.Minimum = 0

        Muestrate()
    End Sub

    Sub UpdateBar()
        Me.Refresh()
        Me.pbarStatus.Value = StatRange
    End Sub

    Private Sub Muestrate()
        Me.Opacity = 1
        Me.Visible = True
        Me.TimerHora.Enabled = True
        Me.Activate()
    End Sub

    Private Sub Apagate()
        Me.Opacity = 0
        Me.TimerHora.Enabled = False
        Me.Visible = False
        Me.ShowInTaskbar = False
    End Sub

    Private Sub frmStatus_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Apagate()
    End Sub
End Class
