' Prints a registration ticket and handles closing, shutdown and key-mode marking for the display
' form. Imprimir reads the printer name from the XML configuration and chooses one of four
' outputs: raw text to a COM port, label commands to LPT1, drawing through PrintDocument, or a raw
' string sent to an installed Windows printer. The PrintDocument path hands its text to the page
' handler through VariableAux and ValorAux. WndProc sets SystemShutdown when Windows asks to end
' the session, and the Closing handler reads that flag to decide whether the form may close. The
' key-mode click opens a modal lookup over a new OleDb connection and, on a match, stops sensor
' capture and starts TimerControlClave, which Deshabilita_ModoClave later stops.
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Threading
Imports MxStdBioSign
Imports PrilaVia
Imports MxSincronizacion

Imports MxClienteBioSign.Mx_Def_Generales

Imports Timer = System.Timers.timer
Imports System.Runtime.InteropServices
Imports System.IO
Imports ADODB

Imports System.Web.Mail
Imports System.Web.UI.WebControls

Imports OleDb
Imports System.Drawing.Printing

Partial Public Class MxFr_Display3
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' LPTPORT  pasar a valor XML
    ''' </summary>
    ''' <remarks></remarks>
    Protected lapso_VerBandera As Long

    '++++++++++++++
    Public Const GENERIC_WRITE = &H40000000
    ''' <summary>
    ''' Port name opened by CreateFile: the lowercased configured name in the COM branch, or always
    ''' "LPT1" in the zebra branch.
    ''' </summary>
    Protected LPTPORT As String
    ''' <summary>
    ''' Raw handle from CreateFile. The FileStream wrapping it does not own it, so it must be
    ''' released by hand with CloseHandle after the stream is closed.
    ''' </summary>
    Protected hPort As Integer
    ''' <summary>
    ''' Result of CloseHandle; it is stored here but not checked.
    ''' </summary>
    Protected retval As Integer
    '++++++++++++++



    Public Structure SECURITY_ATTRIBUTES
        ''' <summary>
        ''' Passed to CreateFile with its default field values; nothing in this file sets them.
        ''' </summary>
        Private nLength As Integer
        Private lpSecurityDescriptor As Integer
        Private bInheritHandle As Integer
    End Structure

    ''' <summary>
    ''' Builds the ticket from NombrePersona, lblTurno, the fixed text "Se ha Registrado:", Variable
    ''' and Valor, then sends it through the path chosen by the printer name. The checks run in
    ''' order and the first match wins. For example, "COM2" goes to the port branch. "COM4" matches
    ''' none of the named branches and prints only if a printer is installed under exactly that
    ''' name. An empty setting prints nothing.
    ''' </summary>
    Public Sub Imprimir(ByVal Variable As String, ByVal Valor As String)

        Dim oConf As MxCL_ConfXML = New MxCL_ConfXML(FileConf)
        Dim Impresora As String = oConf.ExtraerValoresXML(FileConf, "IMPRESORA")

        ' VB treats a Nothing string as equal to "", so both comparisons reject a missing or empty
        ' setting. And does not short-circuit, but both sides are safe to evaluate.
        If Impresora <> "" And Impresora <> Nothing Then 'si el nombre de la impresora son COM1, LPT1 ó LPT2
            If Impresora.ToLower = "com1" Or Impresora.ToLower = "com2" Or Impresora.ToLower = "com3" Then

                ' In this branch the caller's Valor is replaced by the current date and time
                ' before it is written.
                Valor = Date.Now

                LPTPORT = Impresora.ToLower
                Dim myProcessHandle As IntPtr
                Dim myFileStream As System.IO.FileStream
                Dim mySafeFileHandle As IntPtr
                Dim sa As SECURITY_ATTRIBUTES
                hPort = CreateFile(LPTPORT, GENERIC_WRITE, 2, sa, 3, 0, 0)
                mySafeFileHandle = (New System.IntPtr(hPort))

                myProcessHandle = mySafeFileHandle
                ' Assign the file handler to your FileStream.
                myFileStream = New System.IO.FileStream(myProcessHandle, System.IO.FileAccess.Write, False)
                Dim _StreamWriter As StreamWriter = New StreamWriter(myFileStream)

                ' Each field is written between double quotes and ends with CRLF, in a fixed
                ' order. The control bytes follow the last field.
                _StreamWriter.Write(""""c)
                _StreamWriter.Write(vbCrLf)
                _StreamWriter.Write(""""c)
                _StreamWriter.Write(NombrePersona)
                _StreamWriter.Write(""""c)
                _StreamWriter.Write(vbCrLf)
                _StreamWriter.Write(""""c)
                _StreamWriter.Write(lblTurno.Text.Trim)
                _StreamWriter.Write(""""c)
                _StreamWriter.Write(vbCrLf)
                _StreamWriter.Write(""""c)
                _StreamWriter.Write("Se ha Registrado: ")
                _StreamWriter.Write(""""c)
                _StreamWriter.Write(vbCrLf)
                _StreamWriter.Write(""""c)
                _StreamWriter.Write(Variable)
                _StreamWriter.Write(""""c)
                _StreamWriter.Write(vbCrLf)
                _StreamWriter.Write(""""c)
                _StreamWriter.Write(Valor)
                _StreamWriter.Write(""""c)
                _StreamWriter.Write(vbCrLf)
                _StreamWriter.Write(Chr(29))
                _StreamWriter.Write("VB")
                _StreamWriter.Write(Chr(29))
                _StreamWriter.Write("VB")

                _StreamWriter.Flush()

                _StreamWriter.Close()
                myFileStream.Close()

                retval = CloseHandle(hPort)


            ElseIf InStr(Impresora.ToLower, "zebra") > 0 Then

                LPTPORT = "LPT1"
                Dim myProcessHandle As IntPtr
                Dim myFileStream As System.IO.FileStream
                Dim mySafeFileHandle As IntPtr
                Dim sa As SECURITY_ATTRIBUTES
                hPort = CreateFile(LPTPORT, GENERIC_WRITE, 2, sa, 3, 0, 0)
                mySafeFileHandle = (New System.IntPtr(hPort))

                myProcessHandle = mySafeFileHandle
                ' Assign the file handler to your FileStream.
                myFileStream = New System.IO.FileStream(myProcessHandle, System.IO.FileAccess.Write, False)
                Dim _StreamWriter As StreamWriter = New StreamWriter(myFileStream)

                _StreamWriter.WriteLine(" ")
                _StreamWriter.WriteLine("N")

                ' Each text row differs only in its second number, which rises by 30 per row from
                ' 0 to 180. The seven rows are the two "-*-" lines and the five ticket fields
                ' between them.
                _StreamWriter.Write("A150,0,0,4,1,1,N,")
                _StreamWriter.Write(""""c)

                _StreamWriter.Write("-*-")
                _StreamWriter.Write(""""c)
                _StreamWriter.Write(vbCrLf)
                _StreamWriter.Write("A150,30,0,4,1,1,N,")
                _StreamWriter.Write(""""c)
                _StreamWriter.Write(NombrePersona)
                _StreamWriter.Write(""""c)
                _StreamWriter.Write(vbCrLf)
                _StreamWriter.Write("A150,60,0,4,1,1,N,")
                _StreamWriter.Write(""""c)
                _StreamWriter.Write(lblTurno.Text.Trim)
                _StreamWriter.Write(""""c)
                _StreamWriter.Write(vbCrLf)
                _StreamWriter.Write("A150,90,0,4,1,1,N,")
                _StreamWriter.Write(""""c)
                _StreamWriter.Write("Se ha Registrado: ")
                _StreamWriter.Write(""""c)
                _StreamWriter.Write(vbCrLf)
                _StreamWriter.Write("A150,120,0,4,1,1,N,")
                _StreamWriter.Write(""""c)
                _StreamWriter.Write(Variable)
                _StreamWriter.Write(""""c)
                _StreamWriter.Write(vbCrLf)
                _StreamWriter.Write("A150,150,0,4,1,1,N,")
                _StreamWriter.Write(""""c)
                _StreamWriter.Write(Valor)
                _StreamWriter.Write(""""c)
                _StreamWriter.Write(vbCrLf)
                _StreamWriter.Write("A150,180,0,4,1,1,N,")
                _StreamWriter.Write(""""c)
                _StreamWriter.Write("-*-")
                _StreamWriter.Write(""""c)
                _StreamWriter.Write(vbCrLf)

                _StreamWriter.WriteLine("P1")

                _StreamWriter.Flush()

                _StreamWriter.Close()
                myFileStream.Close()

                retval = CloseHandle(hPort)

            ElseIf InStr(Impresora.ToUpper, "SEWOO") > 0 Or InStr(Impresora.ToUpper, "VENDOR") > 0 Or InStr(Impresora.ToUpper, "XEROX PHASER 3117") > 0 Then
                Dim docMatricial As New PrintDocument()
                docMatricial.PrinterSettings.PrinterName = Impresora 'your selected printer here
                AddHandler docMatricial.PrintPage, AddressOf PrintDocument1_Print
                If docMatricial.PrinterSettings.IsValid Then
                    docMatricial.DocumentName = "BioSign"
                    ' Print draws through PrintDocument1_Print, which reads these two fields
                    ' instead of taking parameters. They must therefore be set before Print is
                    ' called, and the handler clears them afterwards.
                    VariableAux = Variable
                    ValorAux = Valor
                    docMatricial.Print()
                Else
                    System.Windows.Forms.MessageBox.Show("Printer is not available.", "Program05", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Else 'No son ninguna de las anteriores

                ' Any other name must exactly match an installed Windows printer. If it does not,
                ' nothing is printed and no message is shown.
                If ValidaImpresora(Impresora) Then
                    Try

                        Dim pDialog As New PrintDialog
                        Dim s As String = NombrePersona + vbCrLf
                        s &= lblTurno.Text + vbCrLf
                        s &= "Se ha Registrado: " + vbCrLf
                        s &= Variable + vbCrLf + Valor + vbCrLf + vbCrLf
                        s &= Chr(29) & "VB" & Chr(0)
                        pDialog.PrinterSettings = New System.Drawing.Printing.PrinterSettings()
                        ' Sends the whole string raw to the named printer. NombrePersona is
                        ' cleared only after a send that does not throw.
                        RawPrinterHelper.SendStringToPrinter(Impresora, s)
                        NombrePersona = ""

                    Catch ex As Exception

                    End Try
                End If

            End If

        End If


    End Sub

    ''' <summary>
    ''' Hand-off from Imprimir to PrintDocument1_Print. Both are emptied once the page has been
    ''' drawn.
    ''' </summary>
    Protected VariableAux As String
    Protected ValorAux As String

    ''' <summary>
    ''' Draws the ticket in points, starting at (8,3). After each line Y grows by LineHeight/2 plus
    ''' LineHeight. For example, with LineHeight 14 each step adds 7+14=21, so the lines land at Y =
    ''' 3, 24, 45 and 66.
    ''' </summary>
    Private Sub PrintDocument1_Print(ByVal sender As Object, ByVal e As PrintPageEventArgs)

        Dim X As Int32 = 8
        Dim Y As Int32 = 3

        ' Create CurrentFont
        Dim CurrentFont As System.Drawing.Font = New System.Drawing.Font("Microsoft Sans Serif", 10)

        e.Graphics.PageUnit = System.Drawing.GraphicsUnit.Point


        ' DrawString(Line to be print, Font Object, Black Color Brush Object)
        Dim LineHeight As Int32 = CurrentFont.GetHeight(e.Graphics) - 2

        e.Graphics.DrawString(NombrePersona, CurrentFont, Brushes.Black, X, Y)

        Y += LineHeight / 2
        Y += LineHeight 'siguiente linea

        e.Graphics.DrawString(lblTurno.Text, CurrentFont, Brushes.Black, X, Y)

        Y += LineHeight / 2
        Y += LineHeight 'siguiente linea

        e.Graphics.DrawString("Se ha Registrado:", CurrentFont, Brushes.Black, X, Y)

        Y += LineHeight / 2
        Y += LineHeight 'siguiente linea

        ' Variable and Valor are drawn as one multi-line string, so their line breaks come from
        ' the embedded CRLFs rather than from Y.
        e.Graphics.DrawString(VariableAux + vbCrLf + ValorAux + vbCrLf + vbCrLf, CurrentFont, Brushes.Black, X, Y)
        Y += LineHeight / 2
        Y += LineHeight 'siguiente linea


        VariableAux = ""
        ValorAux = ""
        ' Only one page is ever produced for a ticket.
        e.HasMorePages = False
        CurrentFont.Dispose()

    End Sub

    ''' <summary>
    ''' Case-sensitive exact match against every installed printer name. The loop does not stop at
    ''' the first hit, and an empty printer list returns False.
    ''' </summary>
    Public Function ValidaImpresora(ByVal Nombre As String) As Boolean
        Dim Encontrado As Boolean = False
        For Each printer As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters

            If printer.ToString = Nombre Then
                Encontrado = True
            End If

        Next printer

        Return Encontrado
    End Function

    ''' <summary>
    ''' Creates the verification timer on first use and then restarts it. lapso_VerBandera is the
    ''' interval in milliseconds and must be positive, because System.Timers.Timer rejects an
    ''' interval of zero or less.
    ''' </summary>
    Private Function Activa_Ver_Flag()
        If IsNothing(TmrVerificaBandera) = True Then
            TmrVerificaBandera = New Timer
        End If

        TmrVerificaBandera.Enabled = True
        TmrVerificaBandera.Interval = lapso_VerBandera
        TmrVerificaBandera.Start()

    End Function


#Region " Windows Form Designer generated code "


#End Region


    ''' <summary>
    ''' During a Windows shutdown, End terminates the process at once. Otherwise the close is
    ''' cancelled unless Salir has been set, so the user cannot simply close the form.
    ''' </summary>
    Private Sub MxFr_Display_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        'Esta formula fue encontrada
        'en el siguiente sitio:
        'http://www.vbdotnetheaven.com/UploadFile/AAPatel/Shutdown%20prevention%20steps(02302005224721PM)/Shutdown%20prevention%20steps.asp
        If SystemShutdown Then
            e.Cancel = False
            End
        Else
            If Not Salir Then e.Cancel = True
        End If
    End Sub

    Private Sub Ico_Actualizacion_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Ico_Actualizacion.Click
        Main.oProcesos.frmActualizador.Show()
    End Sub

    ''' <summary>
    ''' Windows sends this message before logoff or shutdown; WndProc uses it to set SystemShutdown.
    ''' </summary>
    Protected Const WM_QUERYENDSESSION As Int32 = &H11 'Valor para detectar que el sistema quiere apagar o reiniciar

    'Sobrecargamos la función del sistema que recibe los mensajes
    'de windows
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        'Preguntamos si el mensaje que nos pasa es el que quere realmente
        'apagar o reiniciar el ordenador.
        If m.Msg = WM_QUERYENDSESSION Then
            ' The message is still passed to the base WndProc afterwards, so Windows gets its
            ' normal reply.
            SystemShutdown = True
        End If
        'Mandamos el mensaje a la rutina virtual de origen
        MyBase.WndProc(m)

    End Sub

#Region "Estados..."

    Public Enum Panel_Activo
        Panel_Botones
        Panel_Mensaje
    End Enum

    Public Enum Decision_Marca
        Marcacion_Inferior
        Marcacion_Superior
        Marcacion_Nula
    End Enum

    ' Tipos de Horarios
    Public Enum Horarios_Marcacion
        ''' <summary>
        ''' Members take the values 0 to 4 in declaration order, so inserting or reordering members
        ''' changes the number of every member after the change.
        ''' </summary>
        Marcacion_Entrada
        Marcacion_Salida_Colacion
        Marcacion_Entrada_Colacion
        Marcacion_Salida
        Marcacion_Nula
    End Enum

#End Region

    Private Property SystemShutdown() As Boolean
        Get
            Return m_SystemShutdown
        End Get
        Set(ByVal Value As Boolean)
            m_SystemShutdown = Value
        End Set
    End Property

    Protected m_SystemShutdown As Boolean

    ''' <summary>
    ''' Whenever the display regains focus, any marking form left over is disposed and released, and
    ''' bMarcaActiva is reset. Errors during that cleanup are ignored.
    ''' </summary>
    Private Sub MxFr_Display_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        Try
            If frm_Marcaciones IsNot Nothing Then
                frm_Marcaciones.Dispose()
                frm_Marcaciones.Close()
                frm_Marcaciones = Nothing
                bMarcaActiva = False
            End If
        Catch ex As Exception

        End Try

    End Sub

    'Deshabilita la verificación del modo clave, saliendo por la fuerza:
    Public Sub Deshabilita_ModoClave()

        ' Undoes what the key-mode click started: it stops the control timer, clears FlagMarcaRut
        ' and restarts fingerprint capture.
        TimerControlClave.Enabled = False
        TimerControlClave.Stop()
        FlagMarcaRut = False
        oCaptura.InicializaCaptura()

    End Sub

    Private Sub ptbMarcaClave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ptbMarcaClave.Click

        FlagMarcaRut = False

        Apagate()

        ' A new lookup is opened only when none exists. Otherwise the existing window is brought
        ' to the front.
        If IsNothing(obx_FrmMarcacion) = True Then

            ' The connection is opened before the dialog is created and is given to it. The
            ' Finally block disposes both, whether or not a person was found.
            Dim xCnx_Sql As New OleDbConnection(strCon)
            xCnx_Sql.Open()

            obx_FrmMarcacion = New MxFr_MarcacionClave
            Try
                obx_FrmMarcacion.cnx_SQL = xCnx_Sql
                obx_FrmMarcacion.ShowDialog()

                ' An Id_Persona of 0 means no person was identified, and nothing else happens. A
                ' nonzero id disables the sensor, records the activation time for
                ' TimerControlClave and then runs Bloque_Inicial with FlagMarcaRut set and the
                ' same open connection.
                If obx_FrmMarcacion.Id_Persona <> 0 Then

                    FlagMarcaRut = True

                    oCaptura.SensorActivado = False
                    oCaptura.FinalizaCaptura()

                    Muestrate_ModoNormal()

                    FechaHoraActivado = FechaHoraReal()

                    'Activa la Verificación del ModoClave:
                    TimerControlClave.Enabled = True
                    TimerControlClave.Start()

                    Bloque_Inicial(xCnx_Sql, FlagMarcaRut, obx_FrmMarcacion.Id_Persona)
                End If
            Finally
                xCnx_Sql.Dispose()
                xCnx_Sql = Nothing
                obx_FrmMarcacion.Dispose()
                obx_FrmMarcacion = Nothing
            End Try

        Else

            obx_FrmMarcacion.TopMost = True

        End If

    End Sub

End Class
