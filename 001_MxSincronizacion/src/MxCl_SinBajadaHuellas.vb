' Downloads fingerprint data from a web service for local MX03_HUELLA rows still marked as not
' updated, and writes it back into the local table. SincronizacionBajadaHuellas tries each
' configured host alias in turn and calls Gestionar_EnvioIDHuellas with a batch size of 500 until
' one attempt returns True. That method reads the pending IDs through Consultar_HuellasActualiza
' and sends them as comma-separated lists. It decompresses each reply and passes it to
' Actualizar_Huellas, which copies MX03_HUELLA into the matching local rows, sets MX03_ACOK to
' Actualizado and saves. conexionBase is shared by every database method, and an optional status
' form shows progress.
Imports MxSincronizacion.MxWs_SincroHuellas
Imports MxStdBioSign

Public Class MxCl_SinBajadaHuellas

    Private conexionBase As OleDb.OleDbConnection

    Private obx_Configuracion As MxCL_ConfXML

    Private Id_Cliente As Long

    Private Id_Punto As Long

    Private Pass_Punto As String

    ''' <summary>
    ''' Prefix placed before each host alias when SincronizacionBajadaHuellas builds the service
    ''' URL.
    ''' </summary>
    Private protocolWsZendaLor As String = VarDireccionSincro

    Private urlWsZendaLor As String = "/WebService/MxWs_SincroHuellas.asmx"

    Private urlBaseZendaLor As String = ""

    Private obx_Sincronizador As FrmStatusHuellas

    ''' <summary>
    ''' Values stored in MX03_ACOK: 0 marks a row still to be downloaded, 1 marks a row already
    ''' received.
    ''' </summary>
    Enum Estados_Huellas

        Actualizado = 1
        NoActualizado = 0

    End Enum

    ''' <summary>
    ''' IdPunto must parse as a Long, because CLng throws otherwise; Id_Cliente is taken from the
    ''' configuration object.
    ''' </summary>
    Public Sub New(ByRef ConexionSQL As OleDb.OleDbConnection, ByRef ObjetoConfXml As MxCL_ConfXML, ByVal IdPunto As String, _
                   ByVal PassPunto As String)

        conexionBase = ConexionSQL

        obx_Configuracion = ObjetoConfXml

        Id_Cliente = obx_Configuracion.IDCliente

        Id_Punto = CLng(IdPunto)

        Pass_Punto = PassPunto

    End Sub

    ''' <summary>
    ''' conexionBase stays unset here, so SincronizacionBajadaHuellas, which assigns it, must run
    ''' before the other database methods are called directly.
    ''' </summary>
    Public Sub New(ByVal IdPunto As String, _
               ByVal PassPunto As String)

        Id_Punto = CLng(IdPunto)

        Pass_Punto = PassPunto

    End Sub

    Public Sub SincronizacionBajadaHuellas(ByRef ConexionSQL As OleDb.OleDbConnection, ByRef ConfXML As MxCL_ConfXML)

        Dim Resultado_Gestion As Boolean = False

        conexionBase = ConexionSQL

        ' The form exists only for this run and is disposed once the host loop ends.
        obx_Sincronizador = New FrmStatusHuellas()
        obx_Sincronizador.Show()
        obx_Sincronizador.Apagate()

        Dim alias_nodo As String

        ' Hosts are tried in configuration order. An attempt that throws returns False, and the
        ' loop moves on to the next alias.
        For Each alias_nodo In ConfXML.HttpColeccion

            ' For example, alias "srv1" gives protocolWsZendaLor & "srv1" &
            ' "/WebService/MxWs_SincroHuellas.asmx".
            urlBaseZendaLor = protocolWsZendaLor + alias_nodo + urlWsZendaLor

            Resultado_Gestion = Gestionar_EnvioIDHuellas(500, urlBaseZendaLor, obx_Sincronizador)

            If Resultado_Gestion Then
                Exit For
            End If

        Next

        obx_Sincronizador.Dispose()

        obx_Sincronizador = Nothing

    End Sub

    ''' <summary>
    ''' Returns False only when an exception is caught, and returns True without calling the service
    ''' when nothing is pending. Batches applied before a failure stay saved, because
    ''' Actualizar_Huellas writes each batch at once.
    ''' </summary>
    Public Function Gestionar_EnvioIDHuellas(ByVal Cantidad_Huellas As Long, _
                                             ByVal Url_WebServices As String, _
                                             Optional ByRef Formulario_Sincronizador As FrmStatusHuellas = Nothing) As Boolean

        Dim Contador_Huellas_Archivos As Long = 0

        Dim ID_Huellas As String = String.Empty

        Dim DT_Huellas_Consultar As DataTable

        Dim DSHuellas_Sincro As DataSet

        Dim objWebS As MxWs_SincroHuellas.MxWs_SincroHuellas

        Dim IDS_Huellas As String = String.Empty

        Dim Resultado_Exito As Boolean = True

        Try

            objWebS = New MxWs_SincroHuellas.MxWs_SincroHuellas

            ' Only the MX03_ID column comes back, and it is the only column the batching below
            ' reads.
            DT_Huellas_Consultar = Consultar_HuellasActualiza(Estados_Huellas.NoActualizado)

            If DT_Huellas_Consultar.Rows.Count > 0 Then

                If Not IsNothing(Formulario_Sincronizador) Then

                    ' The progress range is the total pending count, and StatRange is advanced per
                    ' row in Actualizar_Huellas.
                    Formulario_Sincronizador.pbarStatus.Maximum = DT_Huellas_Consultar.Rows.Count
                    Formulario_Sincronizador.MaxRange = DT_Huellas_Consultar.Rows.Count
                    Formulario_Sincronizador.StatRange = 0
                    Formulario_Sincronizador.Refresh()
                    Formulario_Sincronizador.UpdateBar()

                End If

                'Valida si no tiene que enviar tanta información a la vez.

                If DT_Huellas_Consultar.Rows.Count <= Cantidad_Huellas Then

                    For Each FilaID As DataRow In DT_Huellas_Consultar.Rows

                        ' Builds "id1,id2,...,". The trailing comma is cut off afterwards.
                        ID_Huellas = ID_Huellas & (FilaID.Item("MX03_ID") & ",")

                    Next

                    ' Rows.Count is above zero here, so the string is non-empty and removing one
                    ' character is safe.
                    IDS_Huellas = Left(ID_Huellas, ID_Huellas.Length - 1)

                    objWebS.Url = Url_WebServices

                    If Not IsNothing(Formulario_Sincronizador) Then

                        Formulario_Sincronizador.pbarStatus.Maximum = DT_Huellas_Consultar.Rows.Count
                        Formulario_Sincronizador.lblIndicador.Text = "Recepcionando Huellas."
                        Formulario_Sincronizador.Refresh()

                    End If

                    ' The service receives the ID list plus the point's ID and password. Its reply
                    ' is a compressed DataSet that is unpacked before use.
                    DSHuellas_Sincro = MxCL_Compresion.DecompressDataSet(objWebS.Sincro_Huellas(IDS_Huellas, CStr(Id_Punto), Pass_Punto))

                    If Not IsNothing(Formulario_Sincronizador) Then

                        Formulario_Sincronizador.StatRange = 0
                        Formulario_Sincronizador.Muestrate()

                    End If

                    Actualizar_Huellas(DSHuellas_Sincro, IDS_Huellas, Formulario_Sincronizador)

                    DSHuellas_Sincro.Dispose()
                    DSHuellas_Sincro = Nothing

                    IDS_Huellas = String.Empty
                    ID_Huellas = String.Empty

                Else

                    ' Rows are sent in slices of Cantidad_Huellas so that no single request
                    ' carries every pending ID.
                    For Each FilaID As DataRow In DT_Huellas_Consultar.Rows

                        ID_Huellas = ID_Huellas & (FilaID.Item("MX03_ID") & ",")

                        ' VB And evaluates both sides. With 500 and 1200 rows, requests go after
                        ' row 500 (rows 1-500) and after row 1000 (rows 501-1000). Rows 1001-1200
                        ' are sent after the loop.
                        If (Contador_Huellas_Archivos + 1) Mod Cantidad_Huellas = 0 And Contador_Huellas_Archivos > 0 Then
                            ' ID_Huellas is cleared after this request, so the next slice starts
                            ' with an empty list.
                            IDS_Huellas = Left(ID_Huellas, ID_Huellas.Length - 1)

                            objWebS.Url = Url_WebServices

                            If Not IsNothing(Formulario_Sincronizador) Then

                                Formulario_Sincronizador.pbarStatus.Maximum = DT_Huellas_Consultar.Rows.Count
                                Formulario_Sincronizador.lblIndicador.Text = "Recepcionando Huellas."
                                Formulario_Sincronizador.Refresh()

                            End If

                            DSHuellas_Sincro = MxCL_Compresion.DecompressDataSet(objWebS.Sincro_Huellas(IDS_Huellas, CStr(Id_Punto), Pass_Punto))

                            If Not IsNothing(Formulario_Sincronizador) Then

                                Formulario_Sincronizador.Muestrate()

                            End If

                            Actualizar_Huellas(DSHuellas_Sincro, IDS_Huellas, Formulario_Sincronizador)

                            DSHuellas_Sincro.Dispose()
                            DSHuellas_Sincro = Nothing

                            IDS_Huellas = String.Empty
                            ID_Huellas = String.Empty

                        End If

                        ' The counter is incremented after the check, so it holds the zero-based
                        ' index of the current row during the test.
                        Contador_Huellas_Archivos = Contador_Huellas_Archivos + 1

                    Next

                    ' This is a reference comparison. It is False after a reset, because the reset
                    ' assigns the String.Empty instance itself. With 1000 rows and batch 500,
                    ' nothing remains and no extra call is made.
                    If ID_Huellas IsNot String.Empty Then

                        IDS_Huellas = Left(ID_Huellas, ID_Huellas.Length - 1)

                        ' objWebS.Url was already set inside the loop, since this branch has more
                        ' rows than one batch, so at least one request was sent.
                        DSHuellas_Sincro = MxCL_Compresion.DecompressDataSet(objWebS.Sincro_Huellas(IDS_Huellas, CStr(Id_Punto), Pass_Punto))

                        Actualizar_Huellas(DSHuellas_Sincro, IDS_Huellas, Formulario_Sincronizador)

                        DSHuellas_Sincro.Dispose()
                        DSHuellas_Sincro = Nothing

                        IDS_Huellas = String.Empty
                        ID_Huellas = String.Empty

                    End If

                End If

            End If

            DT_Huellas_Consultar.Dispose()
            DT_Huellas_Consultar = Nothing

        Catch exc As Exception

            Resultado_Exito = False

        End Try

        Return Resultado_Exito

    End Function

    ''' <summary>
    ''' IDHuellas must be comma-separated numbers, because CLng throws on any other entry.
    ''' </summary>
    Public Sub Actualizar_Huellas(ByRef DSHuellasSincro As DataSet, _
                                            ByVal IDHuellas As String, _
                                            Optional ByRef Formulario_Sincronizador As FrmStatusHuellas = Nothing)

        Dim DSHuellas As DataSet = New DataSet
        Dim DA_Huellas As OleDb.OleDbDataAdapter
        Dim DR_HuellasUpdate As DataRow()
        Dim CMD_Builder As OleDb.OleDbCommandBuilder

        Dim Lista_IDs As String() = IDHuellas.Split(","c)
        Dim Marcadores As String = String.Empty

        ' One positional "?" is added per ID. OleDb ignores parameter names, so the parameters
        ' must be added in the same order as the IDs.
        For Each Id_Texto As String In Lista_IDs
            If Marcadores <> String.Empty Then
                Marcadores = Marcadores & ","
            End If
            Marcadores = Marcadores & "?"
        Next

        Dim sql As String = " SELECT * FROM MX03_HUELLA               "
        sql = sql + " WHERE MX03_ID IN (" + Marcadores + ")   "

        DA_Huellas = New OleDb.OleDbDataAdapter(sql, conexionBase)

        For Each Id_Texto As String In Lista_IDs
            DA_Huellas.SelectCommand.Parameters.Add("@MX03_ID", CLng(Id_Texto))
        Next

        ' AddWithKey loads the primary key, which OleDbCommandBuilder needs in order to generate
        ' the UPDATE used below.
        DA_Huellas.MissingSchemaAction = Data.MissingSchemaAction.AddWithKey
        DA_Huellas.Fill(DSHuellas, "MX03_HUELLA")
        CMD_Builder = New OleDb.OleDbCommandBuilder(DA_Huellas)

        For Each row_HuellasSincro As DataRow In DSHuellasSincro.Tables(0).Rows

            ' Rows returned by the service with no local match are skipped and leave no trace.
            DR_HuellasUpdate = DSHuellas.Tables(0).Select("MX03_Id=" & row_HuellasSincro.Item("MX03_ID"))

            If DR_HuellasUpdate.Length > 0 Then

                DR_HuellasUpdate(0).Item("MX03_HUELLA") = row_HuellasSincro.Item("MX03_HUELLA")
                DR_HuellasUpdate(0).Item("MX03_ACOK") = Estados_Huellas.Actualizado

                If Not IsNothing(Formulario_Sincronizador) Then

                    Formulario_Sincronizador.StatRange = Formulario_Sincronizador.StatRange + 1
                    Formulario_Sincronizador.lblIndicador.Text = "Huellas :" & Formulario_Sincronizador.StatRange & " de " & Formulario_Sincronizador.MaxRange
                    Formulario_Sincronizador.Refresh()
                    Formulario_Sincronizador.UpdateBar()

                End If

            End If

        Next

        ' Only rows changed above are written, one UPDATE each, through the commands built by
        ' CMD_Builder.
        DA_Huellas.Update(DSHuellas, "MX03_HUELLA")

        DA_Huellas.Dispose()
        DA_Huellas = Nothing

    End Sub

    ''' <summary>
    ''' Returns only the MX03_ID values whose MX03_ACOK equals the given state. The adapter opens
    ''' and closes the connection itself if it is closed.
    ''' </summary>
    Public Function Consultar_HuellasActualiza(ByVal Estado_Huellas As Estados_Huellas) As DataTable

        Dim DA_Consulta As OleDb.OleDbDataAdapter
        Dim ConsultaSQL As String = "SELECT MX03_ID FROM MX03_HUELLA    "
        ConsultaSQL = ConsultaSQL + " WHERE MX03_ACOK=?                  "
        Dim DT_Consulta As New DataTable

        DA_Consulta = New OleDb.OleDbDataAdapter(ConsultaSQL, conexionBase)
        DA_Consulta.SelectCommand.Parameters.Add("@MX03_ACOK", Estado_Huellas)
        DA_Consulta.Fill(DT_Consulta)
        DA_Consulta.Dispose()
        DA_Consulta = Nothing

        Return DT_Consulta

    End Function

    ''' <summary>
    ''' Parameters are positional: the state first, then the ID. Unlike Fill, ExecuteNonQuery needs
    ''' conexionBase already open.
    ''' </summary>
    Public Sub Cambiar_HuellasEstados(ByVal Id_Huella As Long, ByVal Estado_Huella As Estados_Huellas)

        Dim CMD_Update As OleDb.OleDbCommand
        Dim SQLUpdate As String = "UPDATE MX03_HUELLA   "
        SQLUpdate = SQLUpdate + " SET MX03_ACOK=?    "
        SQLUpdate = SQLUpdate + " WHERE MX03_ID=?    "

        CMD_Update = New OleDb.OleDbCommand(SQLUpdate, conexionBase)
        CMD_Update.Parameters.Add("@MX03_ACOK", Estado_Huella)
        CMD_Update.Parameters.Add("@MX03_ID", Id_Huella)

        CMD_Update.ExecuteNonQuery()

        CMD_Update.Dispose()
        CMD_Update = Nothing

    End Sub

End Class
