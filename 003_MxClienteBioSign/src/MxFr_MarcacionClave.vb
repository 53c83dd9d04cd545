Imports OleDb

''' <summary>
''' Punch by RUT and key: the employee must be allowed to punch by key (MX01_MARCACIONCLAVE 1).
''' After ShowDialog, Id_Persona is the employee identified, or 0.
''' </summary>
Public Class MxFr_MarcacionClave

    ''' <summary>
    ''' The caller's open connection to the point's database.
    ''' </summary>
    Public cnx_SQL As OleDbConnection
    Public Id_Persona As Long = 0

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim Rut As String = UCase(Replace(Replace(txtRut.Text.Trim, ".", ""), "-", ""))
        For Each Fila As DataRow In MxMd_BD.Consultar(cnx_SQL, "SELECT MX01_ID,MX01_RUT,MX01_CLAVE FROM MX01_PERSONAL WHERE MX01_MARCACIONCLAVE=1 AND FECHAELIMINACION IS NULL").Rows
            If UCase(Replace(Replace(CStr(Fila("MX01_RUT")), ".", ""), "-", "")) = Rut AndAlso Not IsDBNull(Fila("MX01_CLAVE")) AndAlso CStr(Fila("MX01_CLAVE")) = txtClave.Text Then
                Id_Persona = CLng(Fila("MX01_ID"))
                Close()
                Exit Sub
            End If
        Next
        lblError.Text = "RUT o clave no válidos."
        txtClave.Text = ""
        txtRut.Focus()
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Id_Persona = 0
        Close()
    End Sub

End Class
