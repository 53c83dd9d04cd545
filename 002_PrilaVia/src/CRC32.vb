' Computes the standard CRC-32 checksum from a 256-entry lookup table that the constructor fills
' once from the reflected Ethernet polynomial. Each GetCRC32 overload starts from all ones, folds
' the data through that table one byte at a time and complements the result; one reads a byte
' array, the other drains a stream in fixed-size chunks.
Option Explicit On

Imports System.Math
Imports System.IO

Public Class CRC32

    ''' <summary>
    ''' One entry per possible low byte, each holding that byte already shifted through eight
    ''' polynomial rounds.
    ''' </summary>
    Private crc32Table() As Int32

    Public Function GetCRC32(ByRef Buffer() As Byte) As Int64
        ' Return crc of buffer, created with the 
        ' implicit constructor using the ethernet ploynomial 
        Dim value As Int64 = &HFFFFFFFF
        Dim count As Int32
        Dim i As Int32
        Dim temp1 As Int64
        Dim temp2 As Int64

        count = LBound(Buffer)
        For i = count To UBound(Buffer)
            temp1 = (value And &HFF) Xor Buffer(i)
            ' Clearing the low byte first makes the division by 256 exact, so a negative value is
            ' not rounded; for example 0x80000100 divides to 0xFF800001 and the 24-bit mask leaves
            ' 0x800001, a logical right shift by eight.
            value = ((value And &HFFFFFF00) \ &H100) And &HFFFFFF 'shift
            temp2 = crc32Table(temp1)
            value = value Xor temp2
        Next i
        Return (Not value)

    End Function
    Public Function GetCRC32(ByRef stream As Stream) As Int32
        ' Overloaded crc function that computes crc of data streamed from 
        ' System.IO.Stream derived stream objects, returning the crc (int32)

        Dim value As Int32 = &HFFFFFFFF
        Dim byteCount As Int32
        Dim dataBuffer() As Byte
        Dim temp1 As Int32
        Dim temp2 As Int32
        Dim count As Int32
        Dim i As Int32

        ReDim dataBuffer(BUFFER_SIZE)

        ' Reads until Read returns zero, and only the first byteCount bytes of each chunk are
        ' folded in, so a short final read is handled.
        byteCount = stream.Read(dataBuffer, 0, BUFFER_SIZE)
        Do While byteCount > 0
            For i = 0 To (byteCount - 1)
                temp1 = (value And &HFF) Xor dataBuffer(i)
                value = ((value And &HFFFFFF00) \ &H100) And &HFFFFFF 'shift
                temp2 = crc32Table(temp1)
                value = value Xor temp2
            Next i
            byteCount = stream.Read(dataBuffer, 0, BUFFER_SIZE)
        Loop
        dataBuffer = Nothing
        Return Not (value)
    End Function

    Private Const BUFFER_SIZE As Integer = 1024
    Public Sub New()
        Dim crc As Int32
        Dim poly As Int32
        Dim i, j As Int32

        ' ethernet polynomial (expressed in reversed notation)
        poly = &HEDB88320
        ReDim crc32Table(256)
        For i = 0 To 255
            crc = i
            For j = 8 To 1 Step -1
                If (crc And 1) Then
                    ' Clearing bit 0, halving and masking off the sign bit gives a logical one-bit
                    ' right shift; the polynomial is XORed in only when the bit shifted out was 1.
                    crc = Fix((crc And &HFFFFFFFE) \ &H2) And &H7FFFFFFF 'shift
                    crc = crc Xor poly
                Else
                    crc = Fix((crc And &HFFFFFFFE) \ &H2) And &H7FFFFFFF 'shift
                End If
            Next j
            crc32Table(i) = crc
        Next i
    End Sub

End Class
