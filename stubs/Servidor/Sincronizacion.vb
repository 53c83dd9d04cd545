' Part of the central-server stand-in: the synchronisation services of part 001, the upload of
' the point's punches (wsZendaLor_30) and the download in fragments of the client's tables
' (wsZendaLor_40).
Imports MxStdBioSign

Namespace Servicios

    Public Class wsZendaLor_30

        Public Function MxBioSign_BajaRegistro(ByVal Id_Persona As Long, ByVal Id_Sucursal As Long, ByVal Id_Cliente As Long, ByVal Numero_Punto As Long, ByVal Clave_Punto As String) As Byte()
            Return Empaquetar(Eventos(" AND (?=0 OR MX01_ID=?)", Numero_Punto, Id_Persona, Id_Persona))
        End Function

        ''' <summary>
        ''' Inicio answers the server's date (table SERVIDOR); Transaccion stores the point's
        ''' punches (new or already known by ID_SERVIDOR) and answers each one's ID_SERVIDOR.
        ''' </summary>
        Public Function MxBioSign_SubeRegistro(ByVal Operacion As String, ByVal Datos As Byte(), ByVal Numero_Punto As Long, ByVal Clave_Punto As String) As Byte()
            If Punto(Numero_Punto) Is Nothing Then Return Nothing
            If Operacion = "Inicio" Then Return Empaquetar(Servidor())
            If Operacion <> "Transaccion" Then Return Nothing
            Dim Propias As DataColumnCollection = Tabla("MX13_REG_EVENTO", "SELECT * FROM MX13_REG_EVENTO WHERE 1=2").Columns
            Dim Mapa As New DataTable("MX13_REG_EVENTO")
            Mapa.Columns.Add("MX13_ID", GetType(Long))
            Mapa.Columns.Add("ID_SERVIDOR", GetType(Long))
            For Each Fila As DataRow In MxCL_Compresion.DecompressDataSet(Datos).Tables(0).Rows
                Dim Columnas = Fila.Table.Columns.Cast(Of DataColumn)().Where(Function(c) Propias.Contains(c.ColumnName) AndAlso c.ColumnName <> "MX13_ID" AndAlso c.ColumnName <> "ID_SERVIDOR").ToList()
                Dim Valores As New List(Of Object)(Columnas.Select(Function(c) Fila(c)))
                Valores.Add(Fila("MX13_ID"))
                Dim Id As Object = If(IsDBNull(Fila("ID_SERVIDOR")), Nothing, Valor("SELECT MX13_ID FROM MX13_REG_EVENTO WHERE MX13_ID=?", Fila("ID_SERVIDOR")))
                If Id Is Nothing Then
                    Id = Ejecutar("INSERT INTO MX13_REG_EVENTO (" & String.Join(",", Columnas.Select(Function(c) c.ColumnName)) & ",MX13_IDLOCAL) VALUES (" & String.Join(",", Valores.Select(Function(v) "?")) & ")", Valores.ToArray())
                Else
                    Valores.Add(Id)
                    Ejecutar("UPDATE MX13_REG_EVENTO SET " & String.Join(",", Columnas.Select(Function(c) c.ColumnName & "=?")) & ",MX13_IDLOCAL=? WHERE MX13_ID=?", Valores.ToArray())
                End If
                Mapa.Rows.Add(Fila("MX13_ID"), Id)
            Next
            Return Empaquetar(Mapa)
        End Function

        ''' <summary>
        ''' The point's punches as the point keeps them: MX13_ID is the point's own id and
        ''' ID_SERVIDOR the server's.
        ''' </summary>
        Friend Shared Function Eventos(ByVal Filtro As String, ByVal Numero_Punto As Long, ByVal ParamArray Valores As Object()) As DataTable
            Dim Filas As DataTable = Tabla("MX13_REG_EVENTO", "SELECT * FROM MX13_REG_EVENTO WHERE MX13_IDPUNTO=?" & Filtro, {CObj(Numero_Punto)}.Concat(Valores).ToArray())
            For Each Fila As DataRow In Filas.Rows
                Fila("ID_SERVIDOR") = Fila("MX13_ID")
                Fila("MX13_ID") = Fila("MX13_IDLOCAL")
            Next
            Return Filas
        End Function

        Friend Shared Function Servidor() As DataTable
            Dim Fecha As New DataTable("SERVIDOR")
            Fecha.Columns.Add("FECHA", GetType(Date))
            Fecha.Rows.Add(Now)
            Return Fecha
        End Function

    End Class

    Public Class wsZendaLor_40

        Private Shared ReadOnly Tablas As String() = {"MX07_SUCURSAL", "MX01_PERSONAL", "MX04_TURNO", "MX10_ASIGNACIONTURNO", "MX18_CONFIGURACION", "MX03_HUELLA", "MX13_REG_EVENTO"}
        Private Const Tamano As Integer = 100
        Private Const Cambiadas As String = " AND (FECHAACTUALIZACION IS NULL OR FECHAACTUALIZACION>?)"

        ''' <summary>
        ''' Inicio answers how many fragments each table has of the rows changed since Desde
        ''' (table FRAGMENTOS) and the server's date (SERVIDOR); Fragmentacion answers one
        ''' fragment of a table. Fingerprints come without their template, still to be fetched.
        ''' </summary>
        Public Function MxBioSign_Sincronizacion(ByVal Operacion As String, ByVal Tabla As String, ByVal Fragmento As Integer, ByVal Desde As Date, ByVal Numero_Punto As Long, ByVal Clave_Punto As String) As Byte()
            Dim Fila As DataRow = Punto(Numero_Punto)
            If Fila Is Nothing Then Return Nothing
            If Operacion = "Inicio" Then
                Dim Fragmentos As New DataTable("FRAGMENTOS")
                Fragmentos.Columns.Add("TABLA", GetType(String))
                Fragmentos.Columns.Add("CANTIDAD", GetType(Integer))
                For Each Nombre As String In Tablas
                    Dim Cuenta As Long = CLng(Valor("SELECT COUNT(*) FROM " & Nombre & " WHERE " & Filtro(Nombre) & Cambiadas, Dueno(Nombre, Fila), Desde))
                    Fragmentos.Rows.Add(Nombre, CInt(Math.Ceiling(Cuenta / Tamano)))
                Next
                Return Empaquetar(Fragmentos, wsZendaLor_30.Servidor())
            End If
            If Operacion <> "Fragmentacion" OrElse Not Tablas.Contains(Tabla) Then Return Nothing
            Dim Orden As String = Cambiadas & " ORDER BY rowid LIMIT " & Tamano & " OFFSET " & Fragmento * Tamano
            Dim Filas As DataTable
            If Tabla = "MX13_REG_EVENTO" Then
                Filas = wsZendaLor_30.Eventos(Orden, Numero_Punto, Desde)
            Else
                Filas = Almacen.Tabla(Tabla, "SELECT * FROM " & Tabla & " WHERE " & Filtro(Tabla) & Orden, Dueno(Tabla, Fila), Desde)
            End If
            If Tabla = "MX03_HUELLA" Then
                For Each Huella As DataRow In Filas.Rows
                    Huella("MX03_HUELLA") = DBNull.Value
                    Huella("MX03_ACOK") = 0
                Next
            End If
            Return Empaquetar(Filas)
        End Function

        Private Shared Function Filtro(ByVal Tabla As String) As String
            Return If(Tabla = "MX13_REG_EVENTO", "MX13_IDPUNTO=?", "MX00_IDCLIENTE=?")
        End Function

        Private Shared Function Dueno(ByVal Tabla As String, ByVal Punto As DataRow) As Object
            Return If(Tabla = "MX13_REG_EVENTO", Punto("ID"), Punto("IDCLIENTE"))
        End Function

    End Class

End Namespace
