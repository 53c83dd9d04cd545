''' <summary>
''' The prefix of the server addresses of the sync services, as the client's VarDireccion.
''' </summary>
Public Module MxMd_Funciones

    Public VarDireccionSincro As String = "https://"

End Module
