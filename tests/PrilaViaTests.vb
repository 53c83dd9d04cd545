Imports System.Text
Imports PrilaVia

Public Class PrilaViaTests

    <Fact>
    Public Sub CRC32_AmbasSobrecargasDanElValorDeReferencia()
        Dim datos() As Byte = Encoding.ASCII.GetBytes("123456789")
        Dim crc As New CRC32
        Assert.Equal(&HCBF43926L, crc.GetCRC32(datos) And &HFFFFFFFFL)
        ' The stream overload reads from the current position on.
        Dim flujo As Stream = New MemoryStream(Encoding.ASCII.GetBytes("xx123456789"))
        flujo.Position = 2
        Assert.Equal(CInt(&HCBF43926), crc.GetCRC32(flujo))
    End Sub

    <Fact>
    Public Sub GenKey_DependeDelPuntoYDelSensor()
        Dim verificador As New VerificadorPunto
        Assert.Equal(verificador.GenKey(12, "SENSOR-A"), verificador.GenKey(12, "SENSOR-A"))
        Assert.NotEqual(verificador.GenKey(12, "SENSOR-A"), verificador.GenKey(12, "SENSOR-B"))
    End Sub

End Class
