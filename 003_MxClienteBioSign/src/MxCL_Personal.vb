Imports OleDb

''' <summary>
''' An employee: built from the server (with the fingerprints the server keeps, for enrolment) or
''' from the point's database (for punching).
''' </summary>
Public Class MxCL_Personal

    ''' <summary>
    ''' Stays 0 unless Cargar runs on a found row.
    ''' </summary>
    Private _IdPersonal As Long
    Private _Presencia As Long
    Public Nombre As String = ""
    Public APaterno As String = ""
    Public AMaterno As String = ""
    Public Rut As String = ""
    Public CodEmpleado As String = ""
    Public IdCliente As Long
    Public idEmpresa As Long
    Public idSucursal As Long
    Public Huellas As New Collection

    ''' <summary>
    ''' 0 when the person was not found.
    ''' </summary>
    Public ReadOnly Property IdPersonal As Long
        Get
            Return _IdPersonal
        End Get
    End Property

    ''' <summary>
    ''' 1 for an employee who punches presence.
    ''' </summary>
    Public ReadOnly Property Presencia As Long
        Get
            Return _Presencia
        End Get
    End Property

    ''' <summary>
    ''' Asks the configured servers in order (BuscaDatos_Persona) for the person and the
    ''' fingerprints on the server.
    ''' </summary>
    Public Sub New(ByVal IdPersona As Long, ByVal FileConf As String)
        ' The first server that answers without an exception ends the loop, even when the person
        ' was not found. A failure inside the fingerprint loop leaves the fingerprints already
        ' added in Huellas, and the next server adds its own after them.
        Dim Servicio As New MxWs_Personal.MxWs_Personal
        For Each Host As String In New MxStdBioSign.MxCL_ConfXML(FileConf).HttpColeccion
            Try
                Servicio.Url = VarDireccion & Host & "/WebService/MxWs_Personal.asmx"
                ' Uses the point's global NumPunto and PassCliente, not values passed in.
                Dim Datos As DataSet = Servicio.BuscaDatos_Persona(IdPersona, NumPunto, PassCliente)
                If Datos.Tables("MX01_PERSONAL").Rows.Count > 0 Then Cargar(Datos.Tables("MX01_PERSONAL").Rows(0))
                For Each Fila As DataRow In Datos.Tables("MX03_HUELLA").Rows
                    ' Val turns a null CRC32 into 0, since Texto makes it ""; IdCliente is the
                    ' value Cargar set, or 0 when no person row came back.
                    Huellas.Add(New MxCl_Huella With {.IdHuella = CLng(Fila("MX03_ID")), .IdPersonal = IdPersona, .IdDedo = CLng(Fila("MX03_IDDEDO")), .IdCRC32 = CLng(Val(Texto(Fila("MX03_CRC32")))), .IdCliente = IdCliente})
                Next
                Exit For
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Only the local row is read; Huellas stays empty.
    ''' </summary>
    Public Sub New(ByVal IdPersona As Long, ByVal Conexion As OleDbConnection)
        Dim Datos As DataTable = MxMd_BD.Consultar(Conexion, "SELECT * FROM MX01_PERSONAL WHERE MX01_ID=?", IdPersona)
        If Datos.Rows.Count > 0 Then Cargar(Datos.Rows(0))
    End Sub

    Private Sub Cargar(ByVal Fila As DataRow)
        _IdPersonal = CLng(Fila("MX01_ID"))
        ' 0 when the row's table has no MX01_PRESENCIA column or the value is null.
        _Presencia = If(Fila.Table.Columns.Contains("MX01_PRESENCIA") AndAlso Not IsDBNull(Fila("MX01_PRESENCIA")), CLng(Fila("MX01_PRESENCIA")), 0)
        Nombre = Texto(Fila("MX01_NOMBRE"))
        APaterno = Texto(Fila("MX01_APEPAT"))
        AMaterno = Texto(Fila("MX01_APEMAT"))
        Rut = Texto(Fila("MX01_RUT"))
        CodEmpleado = Texto(Fila("MX01_CODEMPLEADO"))
        ' Val reads leading digits, so "12A" gives 12 and "" gives 0.
        IdCliente = CLng(Val(Texto(Fila("MX00_IDCLIENTE"))))
        idEmpresa = CLng(Val(Texto(Fila("MX05_IDEMPRESA"))))
        idSucursal = CLng(Val(Texto(Fila("MX07_IDSUCURSAL"))))
    End Sub

    Private Shared Function Texto(ByVal Valor As Object) As String
        ' Null columns become "", so the text fields never hold DBNull.
        Return If(IsDBNull(Valor), "", CStr(Valor))
    End Function

End Class
