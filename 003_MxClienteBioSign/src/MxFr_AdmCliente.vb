Option Strict Off
Option Explicit On

Imports System.Web.Security

''' <summary>
''' Windows form for editing a client's configuration: it reads the client ID and point ID from the
''' FileConf XML file on load, lets the user change them and optionally set a password, then writes
''' them back. On load failure the form closes itself. Saving runs validation first, copies the text
''' boxes into the private fields, writes the file, and on success reloads the form from the file.
''' </summary>
Public Class MxFr_AdmCliente

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Id_Cliente and Id_Punto hold the values last read from or about to be written to the config
    ''' file; Password is set only by the save button.
    ''' </summary>
    Private Id_Cliente As String
    Private Id_Punto As String
    Private Password As String

    Private Sub MxFr_AdmCliente_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Cargar_XML() Then
            txtId_Cliente.Text = Id_Cliente
            txtId_Punto.Text = Id_Punto
            ' Both password boxes always start empty, since the file keeps only a hash.
            txtPassword.Text = ""
            txtValidarPass.Text = ""
            txtId_Punto.Focus()
        Else
            MsgBox("Error al cargar Configuracion del cliente", 0, "")
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Returns False on any exception, in which case Id_Cliente may already be set while Id_Punto
    ''' is not.
    ''' </summary>
    Private Function Cargar_XML() As Boolean
        Dim bResult As Boolean = False
        Try
            Dim XMLConf As New MxStdBioSign.MxCL_ConfXML(FileConf)

            With XMLConf
                Id_Cliente = .ExtraerValoresXML(FileConf, "IDCLIENTE")
                Id_Punto = .ExtraerValoresXML(FileConf, "IDPUNTO")
            End With

            XMLConf = Nothing

            bResult = True
        Catch ex As Exception
            bResult = False
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Checks stop at the first failure: point ID, then client ID, then passwords. Trimmed
    ''' passwords are compared by hash, so "abc " and "abc" match, while one filled box and one
    ''' blank box fail.
    ''' </summary>
    Private Function Validar() As Boolean
        Dim bResult As Boolean = True

        If txtId_Punto.Text.Trim = "" Then
            MsgBox("Debe ingresar el ID del Punto", 0, "BioSign")
            txtId_Punto.Focus()
            bResult = False
        ElseIf txtId_Cliente.Text.Trim = "" Then
            MsgBox("Debe ingresar el ID del Cliente", 0, "BioSign")
            txtId_Cliente.Focus()
            bResult = False
        ElseIf txtPassword.Text.Trim = "" And txtValidarPass.Text.Trim = "" Then
            'Manda "" para q asigne contraseña x defecto. 
        ElseIf Not FormsAuthentication.HashPasswordForStoringInConfigFile(txtPassword.Text.Trim, "MD5") = FormsAuthentication.HashPasswordForStoringInConfigFile(txtValidarPass.Text.Trim, "MD5") Then
            MsgBox("Las claves ingresadas deben ser iguales", 0, "BioSign")
            txtValidarPass.Focus()
            txtValidarPass.Select(0, txtValidarPass.Text.Length)
            bResult = False
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' CRYPT is written only for a non-blank password, so a blank one keeps the stored hash. The
    ''' hash is taken of Password as typed, without trimming.
    ''' </summary>
    Private Function Guardar_XML() As Boolean
        Dim bResult As Boolean = False

        Try
            Dim XMLConf As New MxStdBioSign.MxCL_ConfXML(FileConf)

            With XMLConf
                .GrabaValoresXML(FileConf, "IDCLIENTE", Id_Cliente)
                .GrabaValoresXML(FileConf, "IDPUNTO", Id_Punto)
                If Password.Trim <> "" Then .GrabaValoresXML(FileConf, "CRYPT", FormsAuthentication.HashPasswordForStoringInConfigFile(Password, "MD5"))
            End With

            XMLConf = Nothing
            bResult = True

        Catch ex As Exception
            bResult = False
        End Try

        Return bResult
    End Function

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click

        ' Fields are overwritten only after validation passes, so a rejected entry leaves them as
        ' loaded.
        If Validar() Then
            Id_Cliente = txtId_Cliente.Text
            Id_Punto = txtId_Punto.Text
            Password = txtPassword.Text

            If Guardar_XML() Then
                MsgBox("Se ha registrado con exito los cambios.", 0, "BioSign")
                ' Re-running the load handler rereads the saved values and clears the password
                ' boxes.
                MxFr_AdmCliente_Load(sender, e)
                Me.Activate()
            Else
                MsgBox("Se origino un error al intentar relizar los cambios.", 0, "BioSign")
            End If
        End If

    End Sub

End Class
