Imports OleDb
Imports MxStdBioSign

''' <summary>
''' Upload of the point's punches (MX13_REG_EVENTO) to the server: those it does not have yet (no
''' ID_SERVIDOR) and those changed since the last full upload, whose server date is kept in
''' MX02_PUNTO.MX02_FHSUBIDA. Each punch sent gets the server's id in ID_SERVIDOR.
''' </summary>
Public Class MxCL_Sincronizacion

    Private Const urlServer As String = "/WebService/wsZendaLor_30.asmx"
    Private Id_Punto As Long
    Private Pass_Punto As String

    Public Sub New(ByVal IdPunto As String, ByVal PassPunto As String)
        Id_Punto = CLng(IdPunto)
        Pass_Punto = PassPunto
    End Sub

    ''' <summary>
    ''' IdEventos limits the upload to those MX13_ID (a comma list); "" sends every pending punch.
    ''' The servers are tried in order until one takes the punches; if none does, nothing
    ''' changes.
    ''' </summary>
    Public Sub SincronizacionSubida(ByRef Conexion As OleDbConnection, ByRef ConfXML As MxCL_ConfXML, ByVal IdEventos As String)
        Dim Servicio As New wsZendaLor.wsZendaLor_30
        Dim Ids As Long() = IdEventos.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(t) CLng(t)).ToArray()
        For Each alias_nodo As String In ConfXML.HttpColeccion
            Try
                Servicio.Url = VarDireccionSincro & alias_nodo & urlServer
                Dim Inicio As DataSet = MxCL_Compresion.DecompressDataSet(Servicio.MxBioSign_SubeRegistro(wsZendaLor.Operaciones.Inicio, Nothing, Id_Punto, Pass_Punto))
                Dim Eventos As New DataSet
                Dim Consulta As New OleDbDataAdapter("SELECT * FROM MX13_REG_EVENTO WHERE " & If(Ids.Length = 0, "ID_SERVIDOR IS NULL OR FECHAACTUALIZACION > (SELECT MX02_FHSUBIDA FROM MX02_PUNTO) OR (SELECT MX02_FHSUBIDA FROM MX02_PUNTO) IS NULL", "MX13_ID IN (" & String.Join(",", Ids.Select(Function(i) "?")) & ")"), Conexion)
                For Each Id As Long In Ids
                    Consulta.SelectCommand.Parameters.Add("@MX13_ID", Id)
                Next
                Consulta.Fill(Eventos, "MX13_REG_EVENTO")
                If Eventos.Tables(0).Rows.Count > 0 Then
                    Dim Respuesta As DataSet = MxCL_Compresion.DecompressDataSet(Servicio.MxBioSign_SubeRegistro(wsZendaLor.Operaciones.Transaccion, MxCL_Compresion.CompressDataSet(Eventos), Id_Punto, Pass_Punto))
                    For Each Fila As DataRow In Respuesta.Tables(0).Rows
                        Dim Comando As New OleDbCommand("UPDATE MX13_REG_EVENTO SET ID_SERVIDOR=? WHERE MX13_ID=?", Conexion)
                        Comando.Parameters.Add("@ID_SERVIDOR", Fila("ID_SERVIDOR"))
                        Comando.Parameters.Add("@MX13_ID", Fila("MX13_ID"))
                        Comando.ExecuteNonQuery()
                    Next
                End If
                If Ids.Length = 0 Then
                    Dim Fecha As New OleDbCommand("UPDATE MX02_PUNTO SET MX02_FHSUBIDA=?", Conexion)
                    Fecha.Parameters.Add("@MX02_FHSUBIDA", Inicio.Tables("SERVIDOR").Rows(0)("FECHA"))
                    Fecha.ExecuteNonQuery()
                End If
                Exit For
            Catch ex As Exception
            End Try
        Next
        Servicio.Dispose()
    End Sub

End Class
