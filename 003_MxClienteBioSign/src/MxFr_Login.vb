' Authenticates a user by RUT and password. On load it reads the client id and server host from
' the configuration file. On accept it normalises the RUT, runs the local checks in
' Validar_Acceso, then asks the web service to validate the credentials. The result is left in the
' public fields Accion, IDSucursal and IDPerfil for the caller to read after the form closes.
Imports System
Imports System.Drawing
Imports System.Data
Imports System.Windows.Forms
Imports System.Resources
Imports System.Drawing.Imaging.ImageAttributes
Imports MxSincronizacion
Imports MxStdBioSign


Partial Public Class MxFr_Login

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    ''' <summary>
    ''' Result for the caller: 1 means accepted and 2 means not accepted. It starts at 2, so closing
    ''' the form any other way reads as a failure.
    ''' </summary>
    Public Accion As Long = 2
    Public IDSucursal As Long = 0
    Public IDPerfil As Long = 0
    Private IDCliente As Long = 0
    Private HttpServer As String = ""

    Private Sub MxFr_Login_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.AllowDrop = True

        Dim ObjConf As MxStdBioSign.MxCL_ConfXML

        'Leer Configuracion
        ObjConf = New MxStdBioSign.MxCL_ConfXML(FileConf)
        ' Kept in fields because every accept attempt needs the client id and host after the
        ' configuration object is released.
        IDCliente = ObjConf.IDCliente
        HttpServer = ObjConf.Http1
        ObjConf = Nothing
    End Sub


    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim ObjValidar As MxStdBioSign.MxCl_Validar
        Dim Rut As String = ""
        Dim resp As Boolean = False

        ' Drops dots and the dash, so "12.345.678-5" becomes "123456785", with the check digit as
        ' the last character.
        Rut = Replace(Replace(txtRut.Text.Trim, ".", ""), "-", "")

        If Validar_Acceso(Rut) Then
            btnAceptar.Enabled = False

            ObjValidar = New MxStdBioSign.MxCl_Validar(NumPunto, PassCliente)
            ObjValidar.urlBaseZendaLor = VarDireccion & HttpServer & "/webservice/wsmxbiox_30.asmx"
            Dim Codigo As Integer = ObjValidar.Validar_UsuarioServidor(IDCliente, Rut, txtPassword.Text)
            resp = (Codigo = MxStdBioSign.MxCl_Validar.USUARIO_VALIDO)

            ' Only profiles 1, 4, 5 and 6 may sign in. Any other profile gets a privilege message
            ' even with valid credentials, and Accion stays 2.
            Select Case ObjValidar.Id_Perfil
                Case 1, 4, 5, 6
                    If resp Then
                        IDSucursal = ObjValidar.Id_Sucursal
                        IDPerfil = ObjValidar.Id_Perfil
                        Accion = 1
                    Else
                        Accion = 2
                        MsgBox("Usuario no valido!!!", MsgBoxStyle.OkOnly, "BioSign - Autenticacion")
                    End If
                    ' A lost connection forces Accion back to 2 and shows its own message after
                    ' any invalid-user message.
                    If Codigo = MxStdBioSign.MxCl_Validar.SIN_CONEXION Then
                        Accion = 2
                        MsgBox("Existe problema con su conexion a Internet", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "BioSign - Autenticacion")
                    End If
                Case Else
                    If resp = False Then
                        Accion = 2
                        MsgBox("Usuario no valido!!!", MsgBoxStyle.OkOnly, "BioSign - Autenticacion")
                    Else
                        Accion = 2
                        MsgBox("Usted no posee privilegios.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "BioSign - Autenticacion")
                    End If
            End Select
            ' Re-enabled so the user can retry; the form closes itself only when the login was
            ' accepted.
            btnAceptar.Enabled = True
            If Accion = 1 Then
                Me.Close()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs the local checks in order: empty RUT, numeric body, check digit, empty password. It
    ''' stops at the first failure with a message and focus on the field to correct, and returns
    ''' True only when all checks pass.
    ''' </summary>
    Private Function Validar_Acceso(ByVal rut As String) As Boolean
        Dim Resp As Boolean = True

        Dim oLN As New MxStdBioSign.MxCl_Validar(NumPunto, PassCliente)


        If rut = Nothing Then
            MsgBox("Ingrese RUT ", MsgBoxStyle.SystemModal, "BioSign - Autenticacion")
            txtRut.Focus()
            Resp = False
        Else
            If rut.Length = 0 Then
                MsgBox("Ingrese RUT ", MsgBoxStyle.SystemModal, "BioSign - Autenticacion")
                txtRut.Focus()
                Resp = False
            Else
                ' All but the last character must be numeric, so for "123456785" the body is
                ' "12345678". A single character leaves an empty body, which IsNumeric rejects.
                If Not IsNumeric(Mid(rut, 1, rut.Length - 1)) Then
                    MsgBox("RUT invalido", MsgBoxStyle.SystemModal, "BioSign - Autenticacion")
                    txtRut.Focus()
                    txtRut.Select(0, txtRut.Text.Length)
                    Resp = False
                Else
                    ' Valida_Rut receives the body and the last character as the check digit, for
                    ' example "12345678" and "5".
                    If Not oLN.Valida_Rut(Mid(rut.Trim, 1, rut.Trim.Length - 1), Mid(rut.Trim, rut.Trim.Length, 1)) Then
                        MsgBox("RUT invalido", MsgBoxStyle.SystemModal, "BioSign - Autenticacion")
                        txtRut.Focus()
                        txtRut.Select(0, rut.Length)
                        Resp = False
                    Else
                        If txtPassword.Text.Trim.Length = 0 Then
                            MsgBox("Ingrese su clave", MsgBoxStyle.OkOnly, "BioSign - Autenticacion")
                            txtPassword.Focus()
                            Resp = False
                        End If
                    End If
                End If
            End If
        End If
        Return Resp
    End Function

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Cancelling reports failure to the caller.
        Accion = 2
        Me.Close()
    End Sub


    Private Sub btnAceptar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnAceptar.MouseMove
        ' Index 1 is the hover image for accept and 0 is its normal image; cancel uses 3 and 2.
        btnAceptar.Image = ImgListBotons.Images(1)
    End Sub

    Private Sub btnAceptar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.MouseLeave
        btnAceptar.Image = ImgListBotons.Images(0)
    End Sub

    Private Sub btnCancelar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.MouseLeave
        btnCancelar.Image = ImgListBotons.Images(2)
    End Sub

    Private Sub btnCancelar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnCancelar.MouseMove
        btnCancelar.Image = ImgListBotons.Images(3)
    End Sub

    ''' <summary>
    ''' Each time this form is activated, any forms held in frm_Marcaciones and frm_Marcaciones2 are
    ''' released and their references cleared; exceptions here are ignored.
    ''' </summary>
    Private Sub MxFr_Login_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Try

            If Not frm_Marcaciones Is Nothing Then
                frm_Marcaciones.Dispose()
                frm_Marcaciones.Close()
                frm_Marcaciones = Nothing
            End If

            If Not frm_Marcaciones2 Is Nothing Then
                frm_Marcaciones2.Dispose()
                frm_Marcaciones2.Close()
                frm_Marcaciones2 = Nothing
            End If

        Catch ex As Exception

        End Try
    End Sub
End Class
