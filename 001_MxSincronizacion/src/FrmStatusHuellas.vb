''' <summary>
''' Shows a small progress window in the lower-right corner of the screen's working area. Set
''' MaxRange before the form loads, because Load copies it into the bar's Maximum. After that, set
''' StatRange and call UpdateBar to move the bar. Apagate hides the form and removes it from the
''' taskbar.
''' </summary>
Public Class FrmStatusHuellas

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    Public Event Sincronizar()

    Public MaxRange As Long = 0
    Public StatRange As Long = 0

    Private Sub FrmStatusHuellas_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.SetBounds(Screen.GetWorkingArea(Me).Width - Me.Width, Screen.GetWorkingArea(Me).Height - Me.Height, Me.Width, Me.Height)
        Me.pbarStatus.Maximum = MaxRange
        Me.pbarStatus.Minimum = 0

        Muestrate()
    End Sub

    Sub Muestrate()
        Me.Opacity = 1
        Me.Visible = True
        Me.Activate()
    End Sub

    Sub Apagate()
        Me.Opacity = 0
        Me.Visible = False
        Me.ShowInTaskbar = False
    End Sub

    Sub UpdateBar()
        Me.Refresh()
        Me.pbarStatus.Value = StatRange
    End Sub
End Class
