''' <summary>
''' The message shown when the server cannot be reached.
''' </summary>
Public Class MxFr_MensajeConexion

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Close()
    End Sub

End Class
