''' <summary>
''' The score that one person's finger gathers while a fingerprint is identified.
''' </summary>
Public Class MxCl_PuntajeHuella
    Public IdPersona As Long
    Public IdDedo As Long
    Public PuntajeAcumulado As Double
    Public NumEncuentro As Integer
End Class
