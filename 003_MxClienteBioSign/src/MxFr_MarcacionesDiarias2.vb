''' <summary>
''' The day's punches for the older display MxFr_Display2.
''' </summary>
Public Class MxFr_MarcacionesDiarias2
    Inherits MxFr_MarcacionesDiarias

    Public Sub New(ByVal Duenio As MxFr_Display2)
        MyBase.New(Duenio)
    End Sub

End Class
