' Shared helpers for copying server rows into local OleDb tables. Actualiza_TablaBD loads the
' whole local table, matches each incoming row on a key column, and inserts or updates through a
' command builder. Unlike the events merge, it overwrites matched rows with no date comparison.
' Traer_CampoFila reads a column by name and returns Nothing when the row or the column is
' missing.
Imports MxUpdateBioSign
Imports OleDb
Imports System.Runtime.InteropServices

Public Module MxFc_Funciones


    ''' <summary>
    ''' Every matched row takes the incoming values for all shared, non-identity columns, even when
    ''' the local copy is newer.
    ''' </summary>
    Sub Actualiza_TablaBD(ByRef Tabla_Envio As DataTable, _
                     ByVal Nombre_Tabla As String, _
                     ByVal Campo_ClaveExterno As String, _
                     ByRef Conexion_BD As OleDb.OleDbConnection)

        Dim ds_Datos As New DataSet
        Dim DA_Tabla As OleDbDataAdapter
        Dim CMD_Builder As OleDbCommandBuilder
        Dim DR_Datos() As DataRow
        Dim Dr_Registro As DataRow
        Dim strFiltro As String = String.Empty

        Try
            ' A closed connection makes this do nothing; exceptions go back to the caller.
            If Conexion_BD.State = ConnectionState.Open Then
                Dim STR_Consulta As String = "SELECT * FROM " & Nombre_Tabla
                DA_Tabla = New OleDbDataAdapter(STR_Consulta, Conexion_BD)
                ' Loading key and AutoIncrement metadata lets the builder produce UPDATE commands
                ' and lets the loop skip identity columns.
                DA_Tabla.MissingSchemaAction = MissingSchemaAction.AddWithKey

                DA_Tabla.Fill(ds_Datos, Nombre_Tabla)
                CMD_Builder = New OleDbCommandBuilder(DA_Tabla)

                If Tabla_Envio.Rows.Count > 0 Then
                    For Each DtRow As DataRow In Tabla_Envio.Rows
                        ' The filter is built without quotes, for example "ID=7", so the key
                        ' column must be numeric.
                        strFiltro = Campo_ClaveExterno & "=" & DtRow.Item(Campo_ClaveExterno)
                        DR_Datos = ds_Datos.Tables(0).Select(strFiltro)

                        ' A key not yet present locally becomes a new Added row, which Update
                        ' inserts.
                        If DR_Datos.Length = 0 Then
                            'Agregar Registro
                            Dr_Registro = ds_Datos.Tables(0).NewRow

                            ' Columns come from the local table; those the server row lacks stay
                            ' empty.
                            For Each Dato_Columna As DataColumn In ds_Datos.Tables(0).Columns

                                If Tabla_Envio.Columns.Contains(Dato_Columna.ColumnName) Then
                                    Dr_Registro.Item(Dato_Columna.ColumnName) = DtRow.Item(Dato_Columna.ColumnName)
                                End If
                            Next
                            ds_Datos.Tables(0).Rows.Add(Dr_Registro)
                        Else
                            'Listar y Actualizar el primer registro encontrado
                            Dr_Registro = DR_Datos(0)

                            ' Only the first local row that matches the key is changed; any
                            ' further duplicates keep their old values.
                            For Each Dato_Columna As DataColumn In ds_Datos.Tables(0).Columns
                                If Tabla_Envio.Columns.Contains(Dato_Columna.ColumnName) Then
                                    If Not ds_Datos.Tables(0).Columns.Item(Dato_Columna.ColumnName).AutoIncrement Then
                                        Dr_Registro.Item(Dato_Columna.ColumnName) = DtRow.Item(Dato_Columna.ColumnName)
                                    End If
                                End If
                            Next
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

    ''' <summary>
    ''' Returns Nothing, not DBNull, when the row is Nothing or lacks the column. Callers can
    ''' therefore treat an absent field and a null field separately.
    ''' </summary>
    Function Traer_CampoFila(ByRef Fila_Datos As DataRow, ByVal Nombre_Campo As String) As Object
        Dim oValor As Object = Nothing
        If Not IsNothing(Fila_Datos) Then
            If Fila_Datos.Table.Columns.Contains(Nombre_Campo) Then
                oValor = Fila_Datos.Item(Nombre_Campo)
            End If
        End If
        Return oValor
    End Function

End Module
