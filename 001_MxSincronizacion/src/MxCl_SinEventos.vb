' Downloads event records from a web service and merges them into a local events table.
' Sincroniza_EventosServidor tries each node alias from the XML configuration in turn and stops at
' the first call that returns and decompresses without an exception. It then passes the first
' table of the result to Actualiza_TablaEventos. That method inserts rows whose ID_SERVIDOR is new
' and overwrites matched rows only when the server's FECHAACTUALIZACION is not older than the
' local one. Nothing is written unless the connection given to the constructor is already open.
Imports MxStdBioSign.Configura_Nodos
Imports MxUpdateBioSign
Imports OleDb
Imports MxStdBioSign

Public Class MxCl_SinEventos
    ''' <summary>
    ''' Set once by the constructor and used by every merge; the assignment from Object requires the
    ''' argument to be an OleDbConnection.
    ''' </summary>
    Dim obx_Conexion As OleDbConnection
    ''' <summary>
    ''' Appended after the node alias; no separator is inserted, so the base address or the alias
    ''' must supply any slash that is needed.
    ''' </summary>
    Dim urlServer As String = "/WebService/wsZendaLor_30.asmx"

    Const Tabla_Eventos As String = "MX13_REG_EVENTO"
    Const Campo_Clave As String = "ID_SERVIDOR"

    Sub New(ByRef ConexionSQL As Object)
        obx_Conexion = ConexionSQL
    End Sub

    Sub Sincroniza_EventosServidor(ByVal Id_Persona As Int64, _
                                   ByVal Id_Sucursal As Int64, _
                                   ByVal Id_Cliente As Int64, _
                                   ByVal Numero_Punto As Int64, _
                                   ByVal Clave_Punto As String, _
                                   ByVal Archivo_Configuracion As String)
        ' Becomes True only after both the service call and the decompression finish without an
        ' exception; it ends the node loop.
        Dim valido As Boolean = False
        Dim alias_nodo As String
        Dim dtsDatos As DataSet
        Dim obj_ConfXml As MxStdBioSign.MxCL_ConfXML
        Dim objWebS As New wsZendaLor.wsZendaLor_30

        obj_ConfXml = New MxStdBioSign.MxCL_ConfXML(Archivo_Configuracion)

        'Recorrido de los nodos para conectarse al interno
        For Each alias_nodo In obj_ConfXml.HttpColeccion
            Try
                ' For example, base "B" and alias "n1" give "Bn1/WebService/wsZendaLor_30.asmx".
                objWebS.Url = MxMd_Funciones.VarDireccionSincro & alias_nodo & urlServer
                dtsDatos = MxStdBioSign.MxCL_Compresion.DecompressDataSet(objWebS.MxBioSign_BajaRegistro(Id_Persona, Id_Sucursal, Id_Cliente, Numero_Punto, Clave_Punto))
                ' An exception from the call or from decompression skips this line, so the loop
                ' moves on to the next alias.
                valido = True
            Catch ex As Exception
                valido = False
            End Try
            If valido Then Exit For
        Next
        obj_ConfXml = Nothing
        ' The proxy is disposed whether or not any node answered.
        objWebS.Dispose()
        objWebS = Nothing

        ' If no alias answered, or the configuration lists none, the DataSet stays Nothing and the
        ' local table is not touched.
        If Not IsNothing(dtsDatos) Then
            ' Only the first table of the returned DataSet is merged.
            Actualiza_TablaEventos(dtsDatos.Tables(0), Tabla_Eventos, Campo_Clave, obx_Conexion)
            dtsDatos.Dispose()
        End If
        dtsDatos = Nothing
    End Sub

    Sub Actualiza_TablaEventos(ByRef Tabla_Envio As DataTable, _
                        ByVal Nombre_Tabla As String, _
                        ByVal Campo_ClaveExterno As String, _
                        ByRef Conexion_BD As OleDb.OleDbConnection)
        Dim ds_Datos As New DataSet
        Dim DA_Tabla As OleDbDataAdapter
        Dim CMD_Builder As OleDbCommandBuilder
        Dim DR_Datos() As DataRow
        Dim Dr_Registro As DataRow
        Dim strFiltro As String = String.Empty
        Dim FechaLocal As Object = Nothing
        Dim FechaServer As Object = Nothing

        Try
            If Conexion_BD.State = ConnectionState.Open Then
                Dim STR_Consulta As String = "SELECT * FROM " & Nombre_Tabla
                DA_Tabla = New OleDbDataAdapter(STR_Consulta, Conexion_BD)
                ' AddWithKey loads the primary key and AutoIncrement flags. The command builder
                ' needs these to generate commands, and the update loop needs them to skip
                ' identity columns.
                DA_Tabla.MissingSchemaAction = MissingSchemaAction.AddWithKey
                DA_Tabla.Fill(ds_Datos, Nombre_Tabla)
                ' The builder is never called directly; attaching it to the adapter lets Update
                ' generate the INSERT and UPDATE commands.
                CMD_Builder = New OleDbCommandBuilder(DA_Tabla)

                ' An empty server table leaves the local table and database unchanged, because
                ' Update is skipped.
                If Tabla_Envio.Rows.Count > 0 Then
                    For Each DtRow As DataRow In Tabla_Envio.Rows
                        ' The key value is concatenated without quotes, so it must be numeric. For
                        ' example, key 15 gives "ID_SERVIDOR=15".
                        strFiltro = Campo_ClaveExterno & "=" & DtRow.Item(Campo_ClaveExterno)
                        DR_Datos = ds_Datos.Tables(0).Select(strFiltro)

                        If DR_Datos.Length = 0 Then
                            'Agregar Registro
                            Dr_Registro = ds_Datos.Tables(0).NewRow

                            ' Only the local columns that the server table has are read from the
                            ' server row; the others stay empty.
                            For Each Dato_Columna As DataColumn In ds_Datos.Tables(0).Columns
                                If Tabla_Envio.Columns.Contains(Dato_Columna.ColumnName) Then
                                    Dr_Registro.Item(Dato_Columna.ColumnName) = DtRow.Item(Dato_Columna.ColumnName)
                                End If
                            Next
                            ' The row enters the Added state, so Update writes it as an INSERT.
                            ds_Datos.Tables(0).Rows.Add(Dr_Registro)
                        Else
                            'Listar y Actualizar el primer registro encontrado
                            Dr_Registro = DR_Datos(0)
                            ' Traer_CampoFila returns Nothing when the column is absent, and the
                            ' check below then leaves the row alone.
                            FechaLocal = MxFc_Funciones.Traer_CampoFila(Dr_Registro, "FECHAACTUALIZACION")
                            FechaServer = MxFc_Funciones.Traer_CampoFila(DtRow, "FECHAACTUALIZACION")

                            ' If either date is missing or DBNull, the local row is kept
                            ' unchanged.
                            If Not IsNothing(FechaLocal) And Not IsDBNull(FechaLocal) And Not IsNothing(FechaServer) And Not IsDBNull(FechaServer) Then
                                ' Equal dates still overwrite. A local 10:00 against a server
                                ' 10:00 is replaced; a local 11:00 against a server 10:00 is kept.
                                If FechaLocal <= FechaServer Then
                                    'Remplazamos los datos por los del servidor
                                    For Each Dato_Columna As DataColumn In ds_Datos.Tables(0).Columns
                                        If Tabla_Envio.Columns.Contains(Dato_Columna.ColumnName) Then
                                            ' Identity columns are skipped, so the local key
                                            ' generated by the database is not overwritten by the
                                            ' server's value.
                                            If Not ds_Datos.Tables(0).Columns.Item(Dato_Columna.ColumnName).AutoIncrement Then
                                                Dr_Registro.Item(Dato_Columna.ColumnName) = DtRow.Item(Dato_Columna.ColumnName)
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Next
                    'Actualizar Tabla
                    DA_Tabla.Update(ds_Datos, Nombre_Tabla)
                    DR_Datos = Nothing
                End If
            End If
        Catch ExcepTabla As Exception
            'Manejar este error en las aplicaciones
            Throw
        End Try
    End Sub

End Class
