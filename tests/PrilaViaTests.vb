Imports System.Text
Imports PrilaVia

Public Class PrilaViaTests

    <Fact>
    Public Sub CRC32_AmbasSobrecargasDanElValorDeReferencia()
        Dim datos() As Byte = Encoding.ASCII.GetBytes("123456789")
        Dim crc As New CRC32
        ' &HCBF43926 is the standard CRC-32 check value for the ASCII text 123456789. The byte
        ' overload's result is masked to its low 32 bits as a Long. The stream overload is
        ' compared as the Integer with the same bits.
        Assert.Equal(&HCBF43926L, crc.GetCRC32(datos) And &HFFFFFFFFL)
        ' The stream overload reads from the current position on.
        Dim flujo As Stream = New MemoryStream(Encoding.ASCII.GetBytes("xx123456789"))
        flujo.Position = 2
        Assert.Equal(CInt(&HCBF43926), crc.GetCRC32(flujo))
    End Sub

    <Fact>
    Public Sub GenKey_DependeDelPuntoYDelSensor()
        Dim verificador As New VerificadorPunto
        ' The key must come out the same for the same point and sensor, and must change when only
        ' the sensor changes.
        Assert.Equal(verificador.GenKey(12, "SENSOR-A"), verificador.GenKey(12, "SENSOR-A"))
        Assert.NotEqual(verificador.GenKey(12, "SENSOR-A"), verificador.GenKey(12, "SENSOR-B"))
    End Sub

End Class

Public Class CapturaTests

    <Fact>
    Public Sub CapturaHuellas_GuardaTresMuestrasDelMismoDedoEnOrden()
        Dim Sensor = NuevoLector()
        ' Finger 2 and the blank finger 0 are offered between the samples of finger 1. The asserts
        ' require the three kept templates to be samples 1, 2 and 3 of finger 1, in that order, so
        ' those two offers are not kept.
        Dim Huellas = ConPasos(Function() Captura.CapturaHuellas(3, Sensor),
                               Soltar(1, 1), Soltar(2, 1), Soltar(0, 1), Soltar(1, 2), Soltar(1, 3), Pulsar(Of frmCaptura)(Function(d) d.btnAceptar))
        Assert.NotNull(Huellas)
        Assert.Equal(3, Huellas.Length)
        For i As Integer = 0 To 2
            Assert.Equal(PlantillaDe(Sensor, 1, i + 1).CRC32, Huellas(i).Template.CRC32)
            Assert.True(Huellas(i).Template.Size > 0)
        Next
    End Sub

    <Fact>
    Public Sub CapturaHuellas_CanceladaDevuelveNothing()
        Dim Sensor = NuevoLector()
        ' Pressing Cancelar after one sample makes CapturaHuellas return Nothing.
        Dim Huellas = ConPasos(Function() Captura.CapturaHuellas(3, Sensor), Soltar(1, 1), Pulsar(Of frmCaptura)(Function(d) d.btnCancelar))
        Assert.Null(Huellas)
    End Sub

    <Fact>
    Public Sub IdentificaHuella_EncuentraLaClaveDelDedoEnrolado()
        Dim Sensor = NuevoLector()
        Dim Busqueda As New Reconocimiento(Sensor)
        For Dedo As Integer = 1 To 4
            Busqueda.Plantillas.Add("P" & Dedo, PlantillaDe(Sensor, Dedo, 1))
        Next
        Dim Puntaje As Integer
        Dim Clave As Object = Nothing
        ' Sample 2 of finger 3 must match its enrolled sample 1 under key P3. Finger 9 was never
        ' enrolled and gives 0, and an empty template gives the invalid-template code.
        Assert.Equal(1L, Busqueda.IdentificaHuella(PlantillaDe(Sensor, 3, 2), Puntaje, Clave))
        Assert.Equal("P3", Clave)
        Assert.Equal(0L, Busqueda.IdentificaHuella(PlantillaDe(Sensor, 9, 1), Puntaje, Clave))
        Assert.Equal(CLng(Reconocimiento.ERR_INVALID_TEMPLATE), Busqueda.IdentificaHuella(New Definiciones_Generales.TTemplate, Puntaje, Clave))
    End Sub

End Class
