''' <summary>
''' A dialog that takes a RUT typed by the user, removes dots and dashes, validates it and looks up
''' the matching person for the client ID read from the configuration file on load. Callers read the
''' public fields Accion and IDEmpleado after the dialog closes: Accion 1 with a nonzero IDEmpleado
''' means a person was found, and Accion 2 means cancelled or not found. The form closes itself on a
''' successful lookup or on cancel. After a failed lookup it stays open for another try.
''' </summary>
Public Class MxFr_BusquedaRut

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Defaults to 2, so closing the window any other way reads as "not found". The value 1 means a
    ''' person was found.
    ''' </summary>
    Public Accion As Long = 2
    ''' <summary>
    ''' Stays 0 unless a lookup succeeds. Mx_Enrolar treats 0 as the signal to stop.
    ''' </summary>
    Public IDEmpleado As Long = 0
    Private IDCliente As Long = 0

    Private Sub MxFr_BusquedaRut_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' inicializaciones varias
        txtrutCompleto.Focus()

        ' The client ID is read once here and scopes every later lookup on this form.
        Dim cnf As MxStdBioSign.MxCL_ConfXML = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
        IDCliente = cnf.IDCliente
        cnf = Nothing

    End Sub

    Private Sub BtnSiguiente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSiguiente.Click

        Dim IDPersona As Long
        IDPersona = 0

        ' Disabled while the lookup runs so repeated clicks don't start it again. It is re-enabled
        ' at the end if the form is still open.
        BtnSiguiente.Enabled = False
        Dim Rut As String = ""

        ' For example, "12.345.678-5" becomes "123456785". The last character is treated as the
        ' check digit.
        Rut = Replace(Replace(txtrutCompleto.Text.Trim(), ".", ""), "-", "")
        If validar_rut(Rut) Then


            IDPersona = Trae_IdPersonal(Mx_Def_Generales.FileConf, Rut, IDCliente)
            ' Both 0 and -1 from the lookup are treated as no match.
            If IDPersona = 0 Or IDPersona = -1 Then
                MsgBox("Usuario no se encuentra registrado", MsgBoxStyle.SystemModal, "BioSign")
                Accion = 2
            Else
                IDEmpleado = IDPersona
                Accion = 1
            End If


        Else
            Accion = 2

        End If

        ' Only a successful lookup closes the form. Otherwise the user can correct the RUT and
        ' retry.
        If Accion = 1 Then
            Me.Close()
        End If

        BtnSiguiente.Enabled = True


    End Sub
    Private Function validar_rut(ByVal Rut As String) As Boolean

        ' Starts as valid. Each failing branch shows a message, refocuses the text box and resets
        ' the result.
        validar_rut = True

        Dim ObjValidar As MxStdBioSign.MxCl_Validar = New MxStdBioSign.MxCl_Validar(Mx_Def_Generales.NumPunto, Mx_Def_Generales.PassCliente)

        If Rut = Nothing Then

            MsgBox("Ingrese RUT ", MsgBoxStyle.SystemModal, "BioSign - Autenticacion")

            txtrutCompleto.Focus()
            validar_rut = False

        ElseIf Rut.Length = 0 Then

            MsgBox("Ingrese RUT ", MsgBoxStyle.SystemModal, "BioSign - Autenticacion")

            txtrutCompleto.Focus()
            validar_rut = False

        ElseIf Not IsNumeric(Mid(Rut, 1, Rut.Length - 1)) Then

            ' Only the part before the last character must be numeric, so the final character is
            ' not checked here.
            MsgBox("RUT invalido", MsgBoxStyle.SystemModal, "BioSign - Autenticacion")

            txtrutCompleto.Focus()
            txtrutCompleto.Select(0, txtrutCompleto.Text.Length)
            validar_rut = False

        Else

            ' The body and the final character are passed separately to Valida_Rut.
            If ObjValidar.Valida_Rut(Mid(Rut.Trim, 1, Rut.Trim.Length - 1), Mid(Rut.Trim, Rut.Trim.Length, 1)) = False Then

                MsgBox("RUT invalido", MsgBoxStyle.SystemModal, "BioSign - Autenticacion")

                txtrutCompleto.Focus()
                txtrutCompleto.Select(0, txtrutCompleto.Text.Length)
                validar_rut = False
            End If

        End If

    End Function


    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Accion = 2
        Me.Close()

    End Sub

    Private Sub btnCancelar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnCancelar.MouseMove
        ' Images 1 and 3 are the hover images, and 0 and 2 are the normal ones.
        btnCancelar.Image = ImgListBotons.Images(1)
    End Sub

    Private Sub btnCancelar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.MouseLeave
        btnCancelar.Image = ImgListBotons.Images(0)
    End Sub

    Private Sub BtnSiguiente_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BtnSiguiente.MouseMove
        BtnSiguiente.Image = ImgListBotons.Images(3)
    End Sub

    Private Sub BtnSiguiente_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSiguiente.MouseLeave
        BtnSiguiente.Image = ImgListBotons.Images(2)
    End Sub

End Class
