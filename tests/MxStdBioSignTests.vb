Imports MxStdBioSign

Public Class MxStdBioSignTests

    ''' <summary>
    ''' Writes the given elements inside a DATASET root to a uniquely named temporary file and
    ''' returns its path.
    ''' </summary>
    Private Function ConfigTemporal(ByVal Contenido As String) As String
        Dim Ruta As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
        File.WriteAllText(Ruta, "<?xml version=""1.0"" encoding=""utf-8""?><DATASET>" & Contenido & "</DATASET>")
        Return Ruta
    End Function

    <Fact>
    Public Sub Configuracion_LeeServidoresEnOrdenYEscribeArchivoDeSoloLectura()
        Dim Ruta As String = ConfigTemporal("<HTTP1>uno:1</HTTP1><HTTP2></HTTP2><HTTP3>tres:3</HTTP3><HTTP4>cuatro:4</HTTP4><IDPUNTO>7</IDPUNTO><IMPRESORA />")
        Dim Conf As New MxCL_ConfXML(Ruta)
        ' The empty HTTP2 is skipped, so three addresses remain, in the order 1, 3, 4.
        Assert.Equal(New String() {"uno:1", "tres:3", "cuatro:4"}, Conf.HttpColeccion.ToArray())
        Assert.Equal(7L, Conf.IDPunto)
        ' A missing element reads as Nothing, while an empty self-closing element reads as an
        ' empty string.
        Assert.Null(Conf.ExtraerValoresXML(Ruta, "NOEXISTE"))
        Assert.Equal("", Conf.ExtraerValoresXML(Ruta, "IMPRESORA"))

        ' The file is made read-only first. Both writes must still land, and the read-only
        ' attribute must be set again afterwards.
        File.SetAttributes(Ruta, FileAttributes.ReadOnly)
        Conf.GrabaValoresXML(Ruta, "IDCLIENTE", "42")
        Conf.GrabaValoresXML(Ruta, "IMPRESORA", "com1")
        Assert.Equal("42", Conf.ExtraerValoresXML(Ruta, "IDCLIENTE"))
        Assert.Equal("com1", Conf.ExtraerValoresXML(Ruta, "IMPRESORA"))
        Assert.True(File.GetAttributes(Ruta).HasFlag(FileAttributes.ReadOnly))
    End Sub

    <Fact>
    Public Sub Compresion_DevuelveElMismoDataSet()
        Dim Tabla As New DataTable("MX03_HUELLA")
        Tabla.Columns.Add("MX03_ID", GetType(Long))
        Tabla.Columns.Add("MX03_HUELLA", GetType(Byte()))
        Tabla.Columns.Add("FECHAACTUALIZACION", GetType(Date))
        ' The bytes 0, 1, 254 and 255 cover both ends of the byte range. The Long column must also
        ' keep its type through compression and back.
        Tabla.Rows.Add(5L, New Byte() {0, 1, 254, 255}, New Date(2026, 12, 15, 8, 30, 0))
        Dim Datos As New DataSet
        Datos.Tables.Add(Tabla)

        Dim Copia As DataTable = MxCL_Compresion.DecompressDataSet(MxCL_Compresion.CompressDataSet(Datos)).Tables(0)
        Assert.Equal(New Byte() {0, 1, 254, 255}, CType(Copia.Rows(0)("MX03_HUELLA"), Byte()))
        Assert.Equal(New Date(2026, 12, 15, 8, 30, 0), CDate(Copia.Rows(0)("FECHAACTUALIZACION")))
        Assert.Equal(GetType(Long), Copia.Columns("MX03_ID").DataType)
    End Sub

    <Fact>
    Public Sub ZonaHoraria_LeeLaFechaQueEscribeFecha_Str()
        ' A time just before midnight with nonzero seconds, so a lost second or a shifted day
        ' would break the equality.
        Dim Fecha As New Date(2026, 12, 15, 23, 59, 58)
        Dim Texto As String = MxClienteBioSign.MxMd_Funciones.Fecha_Str(Fecha)
        Assert.Equal(Fecha, MxCl_ZonaHoraria.DataSet_FechaHora(MxCl_ZonaHoraria.AjustarValoresFechaHora(Texto)))
    End Sub

    <Fact>
    Public Sub ValidaRut_CompruebaElDigitoVerificador()
        Dim Validar As New MxCl_Validar("1", "clave")
        Assert.True(Validar.Valida_Rut("12345678", "5"))
        Assert.False(Validar.Valida_Rut("12345678", "4"))
        ' A lowercase k is accepted as the check digit, and a body that contains a letter is
        ' rejected whatever the digit.
        Assert.True(Validar.Valida_Rut("10000013", "k"))
        Assert.True(Validar.Valida_Rut("10000004", "0"))
        Assert.False(Validar.Valida_Rut("1234a678", "5"))
    End Sub

End Class
