''' <summary>
''' The window that offers a new version of the client: Actualizar installs it, Cerrar leaves it
''' for later.
''' </summary>
Public Class MxFr_Actualizador

    Public Event CerrarVentana()
    Public Event Actualizar()

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub btnActualizar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnActualizar.Click
        RaiseEvent Actualizar()
    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        RaiseEvent CerrarVentana()
    End Sub

End Class
