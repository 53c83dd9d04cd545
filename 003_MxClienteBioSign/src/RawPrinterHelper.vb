Imports System.Runtime.InteropServices

''' <summary>
''' Sends text as it is (raw) to an installed printer through the spooler (winspool).
''' </summary>
Public Class RawPrinterHelper

    ''' <summary>
    ''' Sequential ANSI layout, so the three strings marshal in this order as the document name,
    ''' output file and data type fields that StartDocPrinterA reads at level 1.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
    Private Class DOCINFOA
        Public pDocName As String = "BioSign"
        ''' <summary>
        ''' Left Nothing, so the job goes to the printer's own port rather than to a file.
        ''' </summary>
        Public pOutputFile As String
        ''' <summary>
        ''' With "RAW" the spooler passes the bytes to the printer untouched, so printer control
        ''' codes inside the text reach it as they are.
        ''' </summary>
        Public pDataType As String = "RAW"
    End Class

    ''' <summary>
    ''' The ANSI "A" entry points match DOCINFOA's ANSI strings; hPrinter is filled ByRef only when
    ''' the call succeeds.
    ''' </summary>
    Private Declare Ansi Function OpenPrinter Lib "winspool.drv" Alias "OpenPrinterA" (ByVal szPrinter As String, ByRef hPrinter As IntPtr, ByVal pd As IntPtr) As Boolean
    Private Declare Function ClosePrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr) As Boolean
    Private Declare Ansi Function StartDocPrinter Lib "winspool.drv" Alias "StartDocPrinterA" (ByVal hPrinter As IntPtr, ByVal level As Integer, <[In]()> ByVal di As DOCINFOA) As Boolean
    Private Declare Function EndDocPrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr) As Boolean
    Private Declare Function StartPagePrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr) As Boolean
    Private Declare Function EndPagePrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr) As Boolean
    Private Declare Function WritePrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr, ByVal pBytes As IntPtr, ByVal dwCount As Integer, ByRef dwWritten As Integer) As Boolean

    ''' <summary>
    ''' True when the whole text reached the printer.
    ''' </summary>
    Public Shared Function SendStringToPrinter(ByVal NombreImpresora As String, ByVal Texto As String) As Boolean
        Dim Impresora As IntPtr
        Dim Escritos As Integer
        Dim Enviado As Boolean = False
        ' Encoding.Default is the machine's ANSI code page, so characters outside it are replaced
        ' before they are sent.
        Dim Datos As Byte() = System.Text.Encoding.Default.GetBytes(Texto)
        ' WritePrinter takes a pointer, so the bytes are copied to unmanaged memory, which is
        ' freed at the end whether or not the printer opened.
        Dim Bytes As IntPtr = Marshal.AllocCoTaskMem(Datos.Length)
        Marshal.Copy(Datos, 0, Bytes, Datos.Length)
        ' Each start call that succeeds is matched by its end call, in reverse order: page, then
        ' document, then printer.
        If OpenPrinter(NombreImpresora, Impresora, IntPtr.Zero) Then
            If StartDocPrinter(Impresora, 1, New DOCINFOA) Then
                If StartPagePrinter(Impresora) Then
                    ' Success needs both a successful call and a complete write, so writing 40 of
                    ' 50 bytes returns False.
                    Enviado = WritePrinter(Impresora, Bytes, Datos.Length, Escritos) AndAlso Escritos = Datos.Length
                    EndPagePrinter(Impresora)
                End If
                EndDocPrinter(Impresora)
            End If
            ClosePrinter(Impresora)
        End If
        Marshal.FreeCoTaskMem(Bytes)
        Return Enviado
    End Function

End Class
