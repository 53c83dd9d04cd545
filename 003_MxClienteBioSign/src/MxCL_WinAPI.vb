''' <summary>
''' Keeps a window of the program above the others, or lets it go.
''' </summary>
Public Class MxCL_WinAPI

    Public Shared Sub SiempreEncima(ByVal Ventana As Integer)
        Dim Formulario As Form = TryCast(Control.FromHandle(New IntPtr(Ventana)), Form)
        If Formulario IsNot Nothing Then Formulario.TopMost = True
    End Sub

    Public Shared Sub NoSiempreEncima(ByVal Ventana As Integer)
        Dim Formulario As Form = TryCast(Control.FromHandle(New IntPtr(Ventana)), Form)
        If Formulario IsNot Nothing Then Formulario.TopMost = False
    End Sub

End Class
