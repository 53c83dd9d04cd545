Imports OleDb
Imports MxStdBioSign

''' <summary>
''' Download of the client's tables from the server, in fragments (ID RQT09009): the rows changed
''' since the last download (MX02_PUNTO.MX02_FHBAJADA, the server's date) are merged by key into
''' the local tables, the punches by ID_SERVIDOR; then the fingerprints still lacking their
''' template are fetched. frmStatus shows the progress while SHOWDIALOGSYNC is "1".
''' </summary>
Public Class MxCl_SincronizacionFragmentada

    ''' <summary>
    ''' Service path that is joined to VarDireccionSincro and each alias in HttpColeccion to form
    ''' the address of each server tried.
    ''' </summary>
    Private Const urlServer As String = "/WebService/wsZendaLor_40.asmx"
    ''' <summary>
    ''' Kept as text; CLng converts it on each service call, and it is passed unchanged to the
    ''' fingerprint download.
    ''' </summary>
    Private Id_Punto As String
    Private Pass_Punto As String

    Public Sub New(ByVal IdPunto As String, ByVal PassPunto As String)
        Id_Punto = IdPunto
        Pass_Punto = PassPunto
    End Sub

    ''' <summary>
    ''' Servers are tried in order. The first one that answers Inicio and every fragment gets its
    ''' rows merged, its date stored and the fingerprints fetched, and then the loop stops. An
    ''' exception at any step moves on to the next server, keeping rows already merged while the
    ''' stored date stays as it was.
    ''' </summary>
    Public Sub SincronizacionBajada(ByRef Conexion As OleDbConnection, ByRef ConfXML As MxCL_ConfXML)
        Dim Servicio As New MxWs_Sincronizacion.wsZendaLor_40
        Dim Estado As frmStatus = Nothing
        If ConfXML.ShowDialogSync = "1" Then
            Estado = New frmStatus
            Estado.Show()
        End If
        ' Date.MinValue, kept when MX02_PUNTO has no row or a null date, asks the server for every
        ' row.
        Dim Desde As Date = Date.MinValue
        Dim Lector As OleDbDataReader = New OleDbCommand("SELECT MX02_FHBAJADA FROM MX02_PUNTO", Conexion).ExecuteReader()
        If Lector.Read() AndAlso Not IsDBNull(Lector(0)) Then Desde = CDate(Lector(0))
        ' Closed before the same connection runs the merges and the update below.
        Lector.Close()
        For Each alias_nodo As String In ConfXML.HttpColeccion
            Try
                Servicio.Url = VarDireccionSincro & alias_nodo & urlServer
                Dim Inicio As DataSet = MxCL_Compresion.DecompressDataSet(Servicio.MxBioSign_Sincronizacion(MxWs_Sincronizacion.Operaciones.Inicio, "", 0, Desde, CLng(Id_Punto), Pass_Punto))
                Dim Fragmentos As DataTable = Inicio.Tables("FRAGMENTOS")
                If Estado IsNot Nothing Then
                    ' The bar counts fragments, not rows: two tables with CANTIDAD 3 and 2 give 5
                    ' steps, one per fragment fetched.
                    Estado.MaxRange = Fragmentos.Rows.Cast(Of DataRow)().Sum(Function(f) CInt(f("CANTIDAD")))
                    Estado.pbarStatus.Maximum = CInt(Estado.MaxRange)
                End If
                For Each Fragmento As DataRow In Fragmentos.Rows
                    Dim Tabla As String = CStr(Fragmento("TABLA"))
                    ' Fragments are numbered from 0, so CANTIDAD 3 asks for 0, 1 and 2, and
                    ' CANTIDAD 0 asks for none.
                    For n As Integer = 0 To CInt(Fragmento("CANTIDAD")) - 1
                        Dim Filas As DataTable = MxCL_Compresion.DecompressDataSet(Servicio.MxBioSign_Sincronizacion(MxWs_Sincronizacion.Operaciones.Fragmentacion, Tabla, n, Desde, CLng(Id_Punto), Pass_Punto)).Tables(0)
                        If Tabla = "MX13_REG_EVENTO" Then
                            Call New MxCl_SinEventos(Conexion).Actualiza_TablaEventos(Filas, Tabla, "ID_SERVIDOR", Conexion)
                        Else
                            ' The key of each table is its prefix's id: MX01_PERSONAL's is MX01_ID.
                            Actualiza_TablaBD(Filas, Tabla, Left(Tabla, 4) & "_ID", Conexion)
                        End If
                        If Estado IsNot Nothing Then
                            Estado.StatRange += 1
                            Estado.lblProcesando.Text = Tabla
                            Estado.UpdateBar()
                        End If
                    Next
                Next
                ' Written only after every fragment was merged, and taken from the server so the
                ' next Desde is on the server's clock.
                Dim Fecha As New OleDbCommand("UPDATE MX02_PUNTO SET MX02_FHBAJADA=?", Conexion)
                Fecha.Parameters.Add("@MX02_FHBAJADA", Inicio.Tables("SERVIDOR").Rows(0)("FECHA"))
                Fecha.ExecuteNonQuery()
                ' If this throws, the next server repeats the whole download with the same Desde
                ' read before the loop.
                Call New MxCl_SinBajadaHuellas(Id_Punto, Pass_Punto).SincronizacionBajadaHuellas(Conexion, ConfXML)
                Exit For
            Catch ex As Exception
            End Try
        Next
        Servicio.Dispose()
        ' Exists only when ShowDialogSync was "1"; it is closed whether or not any server
        ' succeeded.
        If Estado IsNot Nothing Then
            Estado.Close()
            Estado.Dispose()
        End If
    End Sub

End Class
