Imports MxSincronizacion
Imports MxStdBioSign
Imports G = MxClienteBioSign.Mx_Def_Generales

Public Class SincronizacionTests

    ''' <summary>
    ''' Downloads from the server into the point's database named by G.strCon, on a connection of
    ''' its own that is closed afterwards.
    ''' </summary>
    Private Sub Bajar()
        Using Conexion As New OleDb.OleDbConnection(G.strCon)
            Conexion.Open()
            Call New MxCl_SincronizacionFragmentada(G.NumPunto, G.PassCliente).SincronizacionBajada(Conexion, New MxCL_ConfXML(G.FileConf))
        End Using
    End Sub

    ''' <summary>
    ''' Uploads the point's rows in the same way, passing an empty string as the last argument.
    ''' </summary>
    Private Sub Subir()
        Using Conexion As New OleDb.OleDbConnection(G.strCon)
            Conexion.Open()
            Call New MxCL_Sincronizacion(G.NumPunto, G.PassCliente).SincronizacionSubida(Conexion, New MxCL_ConfXML(G.FileConf), "")
        End Using
    End Sub

    ''' <summary>
    ''' INSERT OR REPLACE lets a second call overwrite the same person. The stamp, one minute ahead,
    ''' stays later than a download made just before it.
    ''' </summary>
    Private Sub Persona(ByVal Id As Long, ByVal Cliente As Long, ByVal Nombre As String)
        Sembrar("INSERT OR REPLACE INTO MX01_PERSONAL (MX01_ID, MX00_IDCLIENTE, MX07_IDSUCURSAL, MX01_RUT, MX01_NOMBRE, FECHAACTUALIZACION) VALUES (?,?,1,'1-9',?,?)", Id, Cliente, Nombre, Now.AddMinutes(1))
    End Sub

    <Fact>
    Public Sub Bajada_AgregaYActualizaPersonasTurnosYAsignaciones()
        Dim Id As Integer = NuevoId()
        NuevoPunto(Id, Id)
        Persona(Id + 1, Id, "Ana")
        Sembrar("INSERT INTO MX04_TURNO (MX04_ID, MX00_IDCLIENTE, MX04_NOMBRE, FECHAACTUALIZACION) VALUES (?,?,'Diurno',?)", Id + 1, Id, Now)
        Sembrar("INSERT INTO MX10_ASIGNACIONTURNO (MX10_ID, MX00_IDCLIENTE, MX01_ID, MX04_ID, MX10_FH1, MX10_FH4, FECHAACTUALIZACION) VALUES (?,?,?,?,?,?,?)", Id + 1, Id, Id + 1, Id + 1, Today.AddHours(8), Today.AddHours(17), Now)
        ' A person of another client (Id + 50), whom the download must leave out.
        Persona(Id + 9, Id + 50, "De otro cliente")
        Bajar()
        Assert.Equal("Ana", EnPunto("SELECT MX01_NOMBRE FROM MX01_PERSONAL WHERE MX01_ID=?", Id + 1).Rows(0)(0))
        Assert.Equal(1, EnPunto("SELECT * FROM MX10_ASIGNACIONTURNO WHERE MX01_ID=?", Id + 1).Rows.Count)
        Assert.Equal(0, EnPunto("SELECT * FROM MX01_PERSONAL WHERE MX01_ID=?", Id + 9).Rows.Count)

        ' Changes after the first download: Ana is renamed, Bruno is added and the shift is
        ' renamed with a later stamp. The second download must bring all three.
        Persona(Id + 1, Id, "Ana María")
        Persona(Id + 2, Id, "Bruno")
        Sembrar("UPDATE MX04_TURNO SET MX04_NOMBRE='Nocturno', FECHAACTUALIZACION=? WHERE MX04_ID=?", Now.AddMinutes(1), Id + 1)
        Bajar()
        Assert.Equal("Ana María", EnPunto("SELECT MX01_NOMBRE FROM MX01_PERSONAL WHERE MX01_ID=?", Id + 1).Rows(0)(0))
        Assert.Equal("Bruno", EnPunto("SELECT MX01_NOMBRE FROM MX01_PERSONAL WHERE MX01_ID=?", Id + 2).Rows(0)(0))
        Assert.Equal("Nocturno", EnPunto("SELECT MX04_NOMBRE FROM MX04_TURNO WHERE MX04_ID=?", Id + 1).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub BajadaHuellas_TraePorLotesLasNoActualizadasYLasMarca()
        Dim Id As Integer = NuevoId()
        NuevoPunto(Id, Id)
        For i As Integer = 1 To 5
            ' Five server prints with distinct first bytes. Locally, prints 1 to 4 are pending
            ' (MX03_ACOK 0) and print 5 is already marked 1.
            Sembrar("INSERT INTO MX03_HUELLA (MX03_ID, MX01_ID, MX00_IDCLIENTE, MX03_IDDEDO, MX03_HUELLA) VALUES (?,?,?,1,?)", Id + i, Id, Id, New Byte() {CByte(i), 7, 7})
            EjecutarEnPunto("INSERT INTO MX03_HUELLA (MX03_ID, MX01_ID, MX03_IDDEDO, MX03_ACOK) VALUES (?,?,1,?)", Id + i, Id, If(i = 5, 1, 0))
        Next
        Using Conexion As New OleDb.OleDbConnection(G.strCon), Estado As New FrmStatusHuellas
            Conexion.Open()
            Dim Bajada As New MxCl_SinBajadaHuellas(Conexion, New MxCL_ConfXML(G.FileConf), G.NumPunto, G.PassCliente)
            ' Rows 1 to 4 must receive their server bytes and be marked 1. Row 5, already marked,
            ' is not fetched and keeps a null print.
            Assert.True(Bajada.Gestionar_EnvioIDHuellas(2, "https://localhost:" & Puerto & "/WebService/MxWs_SincroHuellas.asmx", Estado))
            For i As Integer = 1 To 4
                Dim Fila As DataRow = EnPunto("SELECT MX03_HUELLA, MX03_ACOK FROM MX03_HUELLA WHERE MX03_ID=?", Id + i).Rows(0)
                Assert.Equal(New Byte() {CByte(i), 7, 7}, CType(Fila(0), Byte()))
                Assert.Equal(1L, CLng(Fila(1)))
            Next
            Assert.True(IsDBNull(EnPunto("SELECT MX03_HUELLA FROM MX03_HUELLA WHERE MX03_ID=?", Id + 5).Rows(0)(0)))
            ' The same window counts the next pass (the next server) from zero.
            Sembrar("INSERT INTO MX03_HUELLA (MX03_ID, MX01_ID, MX00_IDCLIENTE, MX03_IDDEDO, MX03_HUELLA) VALUES (?,?,?,1,?)", Id + 6, Id, Id, New Byte() {6, 7, 7})
            ' A sixth pending print, added after the first pass, must be marked by the second
            ' call, which reuses the same Estado.
            EjecutarEnPunto("INSERT INTO MX03_HUELLA (MX03_ID, MX01_ID, MX03_IDDEDO, MX03_ACOK) VALUES (?,?,1,0)", Id + 6, Id)
            Assert.True(Bajada.Gestionar_EnvioIDHuellas(2, "https://localhost:" & Puerto & "/WebService/MxWs_SincroHuellas.asmx", Estado))
            Assert.Equal(1L, CLng(EnPunto("SELECT MX03_ACOK FROM MX03_HUELLA WHERE MX03_ID=?", Id + 6).Rows(0)(0)))
        End Using
    End Sub

    <Fact>
    Public Sub BajadaEventos_DejaElEventoLocalMasReciente()
        Dim Id As Integer = NuevoId()
        NuevoPunto(Id, Id)
        For i As Integer = 1 To 2
            ' Local event 1 was updated an hour after the server's copy and event 2 an hour before
            ' it. Each is tied to its server row through ID_SERVIDOR and MX13_IDLOCAL.
            EjecutarEnPunto("INSERT INTO MX13_REG_EVENTO (MX13_ID, ID_SERVIDOR, MX01_ID, MX13_FH1, FECHAACTUALIZACION) VALUES (?,?,?,?,?)", i, Id + i, Id, Today.AddHours(8), If(i = 1, Now.AddHours(1), Now.AddHours(-1)))
            Sembrar("INSERT INTO MX13_REG_EVENTO (MX13_ID, MX13_IDLOCAL, MX13_IDPUNTO, MX01_ID, MX13_FH1, FECHAACTUALIZACION) VALUES (?,?,?,?,?,?)", Id + i, i, Id, Id, Today.AddHours(9), Now)
        Next
        ' A column of the point's own, which the server's rows lack.
        EjecutarEnPunto("ALTER TABLE MX13_REG_EVENTO ADD MX13_NOTA TEXT(20)")
        Bajar()
        ' The newer local event 1 keeps 08:00, while event 2 takes the server's 09:00. The extra
        ' local column must not stop the download.
        Assert.Equal(Today.AddHours(8), CDate(EnPunto("SELECT MX13_FH1 FROM MX13_REG_EVENTO WHERE ID_SERVIDOR=?", Id + 1).Rows(0)(0)))
        Assert.Equal(Today.AddHours(9), CDate(EnPunto("SELECT MX13_FH1 FROM MX13_REG_EVENTO WHERE ID_SERVIDOR=?", Id + 2).Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub Bajada_FilasQueNoSeGuardan_NoAvanzanLaFecha()
        Dim Id As Integer = NuevoId()
        NuevoPunto(Id, Id)
        ' The employee code still numeric, as before the start's schema step.
        EjecutarEnPunto("ALTER TABLE MX01_PERSONAL ALTER COLUMN MX01_CODEMPLEADO INTEGER")
        ' A-12 is not a number, so while the column is INTEGER the row cannot be stored and
        ' MX02_FHBAJADA must stay empty.
        Sembrar("INSERT INTO MX01_PERSONAL (MX01_ID, MX00_IDCLIENTE, MX07_IDSUCURSAL, MX01_RUT, MX01_NOMBRE, MX01_CODEMPLEADO, FECHAACTUALIZACION) VALUES (?,?,1,'1-9','Ana','A-12',?)", Id + 1, Id, Now)
        Bajar()
        Assert.True(IsDBNull(EnPunto("SELECT MX02_FHBAJADA FROM MX02_PUNTO").Rows(0)(0)))
        ' Applies Main's step for the employee code column, after which the person can be stored.
        PasoDeMain("Alter_Columna_CodEmpleado")
        ' A punch of the point, not uploaded yet, holds the point's id of a punch the server has.
        EjecutarEnPunto("INSERT INTO MX13_REG_EVENTO (MX13_ID, MX01_ID, MX13_FH1, FECHAACTUALIZACION) VALUES (1,?,?,?)", Id + 1, Today.AddHours(8), Now)
        Sembrar("INSERT INTO MX13_REG_EVENTO (MX13_IDLOCAL, MX13_IDPUNTO, MX01_ID, MX13_FH1, FECHAACTUALIZACION) VALUES (1,?,?,?,?)", Id, Id + 1, Today.AddHours(9), Now)
        ' The person is now stored with A-12, yet the date still stays empty. The test ties this
        ' to the punch whose local id clashes with the server's.
        Bajar()
        Assert.Equal("A-12", EnPunto("SELECT MX01_CODEMPLEADO FROM MX01_PERSONAL WHERE MX01_ID=?", Id + 1).Rows(0)(0))
        Assert.True(IsDBNull(EnPunto("SELECT MX02_FHBAJADA FROM MX02_PUNTO").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub Subida_GuardaIdServidorYNoRepiteElEnvio()
        Dim Id As Integer = NuevoId()
        NuevoPunto(Id, Id)
        For i As Integer = 1 To 2
            ' Two punches at 08:00 and 09:00 with no ID_SERVIDOR, last updated five minutes ago.
            EjecutarEnPunto("INSERT INTO MX13_REG_EVENTO (MX01_ID, MX13_FH1, MX13_IDPUNTO, FECHAACTUALIZACION) VALUES (?,?,?,?)", Id, Today.AddHours(7 + i), Id, Now.AddMinutes(-5))
        Next
        Subir()
        Dim Locales As DataTable = EnPunto("SELECT MX13_ID, ID_SERVIDOR FROM MX13_REG_EVENTO")
        Assert.All(Locales.Rows.Cast(Of DataRow)(), Sub(f) Assert.False(IsDBNull(f("ID_SERVIDOR"))))
        For Each Fila As DataRow In Locales.Rows
            ' Each uploaded row must be found on the server by its new id, with MX13_IDLOCAL equal
            ' to the local MX13_ID.
            Assert.Equal(CLng(Fila("MX13_ID")), CLng(EnServidor("SELECT MX13_IDLOCAL FROM MX13_REG_EVENTO WHERE MX13_ID=?", Fila("ID_SERVIDOR")).Rows(0)(0)))
        Next
        ' The server then sets FH2 on both rows. The second upload must not send the local copies
        ' back over them, so both rows keep FH2.
        Sembrar("UPDATE MX13_REG_EVENTO SET MX13_FH2=? WHERE MX13_IDPUNTO=?", Today.AddHours(13), Id)
        Subir()
        Assert.Equal(2, EnServidor("SELECT * FROM MX13_REG_EVENTO WHERE MX13_IDPUNTO=? AND MX13_FH2 IS NOT NULL", Id).Rows.Count)
    End Sub

    <Fact>
    Public Sub SinServidores_NoEscribeNadaNiFalla()
        Dim Id As Integer = NuevoId()
        ' All four server addresses point at ports where the test expects no server to answer.
        NuevoPunto(Id, Id, {"localhost:1", "localhost:2", "localhost:3", "localhost:4"})
        EjecutarEnPunto("INSERT INTO MX13_REG_EVENTO (MX01_ID, MX13_FH1, FECHAACTUALIZACION) VALUES (?,?,?)", Id, Now, Now)
        Bajar()
        Subir()
        ' Neither direction may throw. The punch keeps a null ID_SERVIDOR, both sync dates stay
        ' empty and no person arrives.
        Assert.True(IsDBNull(EnPunto("SELECT ID_SERVIDOR FROM MX13_REG_EVENTO").Rows(0)(0)))
        Dim Punto As DataRow = EnPunto("SELECT MX02_FHSUBIDA, MX02_FHBAJADA FROM MX02_PUNTO").Rows(0)
        Assert.True(IsDBNull(Punto(0)) AndAlso IsDBNull(Punto(1)))
        Assert.Equal(0, EnPunto("SELECT * FROM MX01_PERSONAL").Rows.Count)
    End Sub

End Class
