Imports OleDb

''' <summary>
''' The day's punches of the point: person, shift and the four times. While it is open the
''' display's bMarcaActiva is set.
''' </summary>
Public Class MxFr_MarcacionesDiarias

    ''' <summary>
    ''' The display that opened this form, kept so that closing the form can clear its bMarcaActiva
    ''' flag.
    ''' </summary>
    Private Duenio As MxFr_Display3

    Public Sub New(ByVal Duenio As MxFr_Display3)
        MyBase.New()
        InitializeComponent()
        Me.Duenio = Duenio
    End Sub

    Private Sub MxFr_MarcacionesDiarias_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Marcas As New DataTable
        ' Columns added by name alone hold strings, so the four times are shown as text already
        ' formatted by Hora, in the same order as the values in Rows.Add below.
        For Each Columna As String In {"Nombre", "Turno", "Entrada", "Salida Colación", "Entrada Colación", "Salida"}
            Marcas.Columns.Add(Columna)
        Next
        Using Conexion As New OleDbConnection(strCon)
            ' The LEFT JOINs keep punches whose person or shift is missing. A row counts for today
            ' when its first non-null time, taken in the order FH1 to FH4, is at or after midnight
            ' of FechaHoraReal's date. Rows are sorted by that same time.
            For Each Fila As DataRow In MxMd_BD.Consultar(Conexion, "SELECT MX01_PERSONAL.MX01_NOMBRE, MX01_PERSONAL.MX01_APEPAT, MX04_TURNO.MX04_NOMBRE, MX13_FH1, MX13_FH2, MX13_FH3, MX13_FH4 " &
                    "FROM (MX13_REG_EVENTO LEFT JOIN MX01_PERSONAL ON MX13_REG_EVENTO.MX01_ID = MX01_PERSONAL.MX01_ID) LEFT JOIN MX04_TURNO ON MX13_REG_EVENTO.MX04_IDTURNO = MX04_TURNO.MX04_ID " &
                    "WHERE MX13_REG_EVENTO.FECHAELIMINACION IS NULL AND COALESCE(MX13_FH1,MX13_FH2,MX13_FH3,MX13_FH4) >= ? ORDER BY COALESCE(MX13_FH1,MX13_FH2,MX13_FH3,MX13_FH4)", FechaHoraReal().Date).Rows
                ' VB's & treats DBNull as empty text, and Trim removes the space left by a missing
                ' part, so "Ana" with no surname gives "Ana".
                Marcas.Rows.Add(Trim(Fila(0) & " " & Fila(1)), Fila(2), Hora(Fila(3)), Hora(Fila(4)), Hora(Fila(5)), Hora(Fila(6)))
            Next
        End Using
        dgvMarcaciones.DataSource = Marcas
    End Sub

    Private Shared Function Hora(ByVal Valor As Object) As String
        ' A punch not yet made (DBNull) shows blank; any other value shows as 24-hour time, so
        ' 2:05 p.m. shows as 14:05.
        Return If(IsDBNull(Valor), "", Format(CDate(Valor), "HH:mm"))
    End Function

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        Close()
    End Sub

    Private Sub MxFr_MarcacionesDiarias_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' FormClosed is raised whether the form is closed by btnCerrar or by the window's own
        ' close box.
        Duenio.bMarcaActiva = False
    End Sub

End Class
