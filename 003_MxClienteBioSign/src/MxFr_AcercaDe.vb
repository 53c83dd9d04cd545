''' <summary>
''' The about box: the program and its version.
''' </summary>
Public Class MxFr_AcercaDe

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        lblVersion.Text = "Versión " & VersionSW
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Close()
    End Sub

End Class
