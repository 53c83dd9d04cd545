Namespace MxStdBioSign

    ''' <summary>
    ''' RUT check and the server login of the supervisors who may enrol.
    ''' </summary>
    Public Class MxCl_Validar

        ''' <summary>
        ''' Results of Validar_UsuarioServidor.
        ''' </summary>
        Public Const USUARIO_NO_VALIDO As Integer = 0
        Public Const USUARIO_VALIDO As Integer = 1
        Public Const SIN_CONEXION As Integer = 3

        Public urlBaseZendaLor As String = ""
        Public Id_Perfil As Long
        Public Id_Sucursal As Long

        Private IdPunto As String
        Private PassPunto As String

        Public Sub New(ByVal IdPunto As String, ByVal PassPunto As String)
            Me.IdPunto = IdPunto
            Me.PassPunto = PassPunto
        End Sub

        ''' <summary>
        ''' Chilean RUT check digit, modulo 11 with weights 2 to 7 from the right: 11 gives "0" and
        ''' 10 gives "K" (either case).
        ''' </summary>
        Public Function Valida_Rut(ByVal Cuerpo As String, ByVal Digito As String) As Boolean
            If Cuerpo = "" OrElse Not Cuerpo.All(AddressOf Char.IsDigit) Then Return False
            Dim Suma As Integer = 0
            Dim Factor As Integer = 2
            For i As Integer = Cuerpo.Length - 1 To 0 Step -1
                Suma += Val(Cuerpo(i)) * Factor
                Factor = If(Factor = 7, 2, Factor + 1)
            Next
            Dim Resto As Integer = 11 - (Suma Mod 11)
            Dim Esperado As String = If(Resto = 11, "0", If(Resto = 10, "K", CStr(Resto)))
            Return Esperado = UCase(Digito)
        End Function

        ''' <summary>
        ''' Asks the login service at urlBaseZendaLor. USUARIO_VALIDO also sets Id_Perfil and
        ''' Id_Sucursal; USUARIO_NO_VALIDO is a wrong RUT or key; SIN_CONEXION means the service
        ''' did not answer.
        ''' </summary>
        Public Function Validar_UsuarioServidor(ByVal IdCliente As Long, ByVal Rut As String, ByVal Clave As String) As Integer
            Dim Datos As DataSet
            Try
                Dim Servicio As New wsmxbiox_30
                Servicio.Url = urlBaseZendaLor
                Datos = MxCL_Compresion.DecompressDataSet(Servicio.Validar_Usuario(IdCliente, Rut, Clave, IdPunto, PassPunto))
            Catch ex As Exception
                Return SIN_CONEXION
            End Try
            If Datos.Tables.Count = 0 OrElse Datos.Tables(0).Rows.Count = 0 Then Return USUARIO_NO_VALIDO
            Id_Perfil = CLng(Datos.Tables(0).Rows(0)("ID_PERFIL"))
            Id_Sucursal = CLng(Datos.Tables(0).Rows(0)("ID_SUCURSAL"))
            Return USUARIO_VALIDO
        End Function

    End Class

End Namespace
