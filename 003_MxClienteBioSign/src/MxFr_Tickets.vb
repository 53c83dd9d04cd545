''' <summary>
''' Chooses the ticket printer, kept as IMPRESORA in the configuration: a serial port (com1 to
''' com3) or an installed printer; none means no ticket.
''' </summary>
Public Class MxFr_Tickets

    Private Const SinTicket As String = "(Sin ticket)"

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub MxFr_Tickets_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cboImpresora.Items.AddRange(New Object() {SinTicket, "com1", "com2", "com3"})
        For Each Impresora As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            cboImpresora.Items.Add(Impresora)
        Next
        Dim Actual As String = New MxStdBioSign.MxCL_ConfXML(FileConf).ExtraerValoresXML(FileConf, "IMPRESORA")
        cboImpresora.SelectedItem = If(Actual = "" OrElse Not cboImpresora.Items.Contains(Actual), SinTicket, Actual)
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim Elegida As String = CStr(cboImpresora.SelectedItem)
        Call New MxStdBioSign.MxCL_ConfXML(FileConf).GrabaValoresXML(FileConf, "IMPRESORA", If(Elegida = SinTicket, "", Elegida))
        Close()
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Close()
    End Sub

End Class
