''' <summary>
''' Helpers that call the server's web services through the HTTP addresses in the configuration,
''' read values from an XML file, rewrite event rows in the local OLE DB database and serialize a
''' date string as DataSet XML. The web-service functions share one pattern: build each URL from
''' Mx_Def_Generales.varDireccion, a host entry and a fixed .asmx path, try the hosts in order, and
''' stop at the first usable answer. EsSucursalMultiple first calls LecturaWS_Timeout as a
''' short-timeout reachability check. Trae_IdPersonal reads its hosts through ExtraerValoresXML.
''' </summary>
Module MxMd_Funciones
    ''' <summary>
    ''' Calls TraerFecha on each configured host with a 3000 ms timeout and returns True as soon as
    ''' one call does not throw; False means every host threw or the list was empty.
    ''' </summary>
    Public Function LecturaWS_Timeout() As Boolean
        Dim Exito As Boolean
        Dim NombreMetodoWs As String = "/WebService/MxWs_ValidadoresFecha.asmx"
        Exito = False

        Dim WS As New MxWs_ValidadoresFecha.MxWs_ValidadoresFecha
        WS.Timeout = 3000
        Dim CXML As New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)

        For Each DireccionHTTP As String In CXML.HttpColeccion
            Try
                WS.Url = Mx_Def_Generales.varDireccion + DireccionHTTP + NombreMetodoWs
                WS.TraerFecha()
                Exito = True
            Catch ex As Exception
                Exito = False
            End Try

            If Exito Then Exit For
        Next

        CXML = Nothing

        WS.Dispose()
        WS = Nothing

        LecturaWS_Timeout = Exito
    End Function

    ''' <summary>
    ''' The second loop runs only after LecturaWS_Timeout found a reachable host, because its proxy
    ''' keeps the default timeout.
    ''' </summary>
    Public Function EsSucursalMultiple() As Boolean
        If LecturaWS_Timeout() Then
            Try
                Dim NombreMetodoWS As String = "/WebService/MxWs_ValidadoresFecha.asmx"
                Dim ExitoWS As Boolean = False

                Dim xWS As New MxWs_ValidadoresFecha.MxWs_ValidadoresFecha
                Dim xCL As New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)

                For Each DireccionHTTP As String In xCL.HttpColeccion
                    Try
                        xWS.Url = Mx_Def_Generales.varDireccion + DireccionHTTP + NombreMetodoWS
                        ExitoWS = xWS.PuntoSucursalMultiple(Mx_Def_Generales.NumPunto, Mx_Def_Generales.PassCliente)
                    Catch ex As Exception
                        ExitoWS = False
                    End Try

                    ' A host answering False is treated like a failed one and the next host is
                    ' asked, so the result is True if any host answers True.
                    If ExitoWS Then Exit For
                Next

                xCL = Nothing

                xWS.Dispose()
                xWS = Nothing

                EsSucursalMultiple = ExitoWS
            Catch ex As Exception
                EsSucursalMultiple = False
            End Try
        Else
            EsSucursalMultiple = False
        End If
    End Function

    ''' <summary>
    ''' Any failure is returned as the string "-1", which Trae_IdPersonal reads as no answer. This
    ''' includes a call that throws and an IdCliente that CDbl cannot convert.
    ''' </summary>
    Private Function Busca_Server_idPersonal(ByVal Rut As String, ByVal IdCliente As String, _
                                                    ByVal HTTPXML As String) As String
        Try
            Dim xWS As New MxWs_Personal.MxWs_Personal
            xWS.Url = Mx_Def_Generales.varDireccion + HTTPXML + "/WebService/MxWs_Personal.asmx"

            Dim idPersonal As String = xWS.Existe_Persona(Rut, CDbl(IdCliente), Mx_Def_Generales.NumPunto, Mx_Def_Generales.PassCliente)

            Busca_Server_idPersonal = idPersonal
        Catch ex As Exception
            Busca_Server_idPersonal = "-1"
        End Try
    End Function

    ''' <summary>
    ''' Tries the hosts under keys HTTP1 to HTTP4 of the XML file in that order. For example, if
    ''' HTTP1 yields "-1" and HTTP2 yields "15", Cont becomes 1 and "15" is returned. If all four
    ''' yield "-1", the number 0 is returned instead.
    ''' </summary>
    Public Function Trae_IdPersonal(ByVal PathXML As String, ByVal Rut As String, ByVal IdCliente As String) As Object
        Dim Cont As Integer = 0
        Dim NumHttp As Integer = 1

        Dim idPersonalServer As String


        Do
            idPersonalServer = Busca_Server_idPersonal(Rut, IdCliente, MxMd_Funciones.ExtraerValoresXML(PathXML, "HTTP" + NumHttp.ToString))
            If idPersonalServer <> "-1" Then
                Cont = 1
                Exit Do
            End If
            NumHttp += 1
        Loop Until NumHttp > 4


        If Cont = 0 Then
            Return 0
        Else
            Return idPersonalServer
        End If
    End Function

    ''' <summary>
    ''' Looks only at direct children of the root and takes the first whose name equals Key exactly.
    ''' It returns that element's first child's InnerText, or "" when the element has no children.
    ''' If nothing matches, Retorno is never assigned and Nothing is returned.
    ''' </summary>
    Public Function ExtraerValoresXML(ByVal RutaArchivoXML As String, ByVal Key As String) As String
        Dim XMLDocument As New Xml.XmlDocument
        XMLDocument.Load(RutaArchivoXML)
        Dim nodo As System.Xml.XmlNode
        Dim Retorno As String
        For Each nodo In XMLDocument.DocumentElement.ChildNodes
            If nodo.Name = Key Then
                If nodo.ChildNodes(0) Is Nothing Then
                    Retorno = ""
                Else
                    Retorno = nodo.ChildNodes(0).InnerText
                End If
                Exit For
            End If
        Next
        Return Retorno
    End Function

    ''' <summary>
    ''' Finds MX10_ASIGNACIONTURNO rows referenced by events whose MX10_ASIGTURNO equals their own
    ''' MX01_ID and whose FH1, FH2 or FH3 real time is at or after a fixed cutoff. For each such row
    ''' it sets MX01_ID on every event with that MX10_ASIGTURNO and stamps fechaActualizacion.
    ''' </summary>
    Public Sub Corrigue_RegEventos(ByVal fechaActualizacion As DateTime)
        Dim objConn As New Oledb.OleDbConnection
        Dim da As Oledb.OleDbDataAdapter
        Dim dt As New DataTable
        Dim dr As DataRow
        ' The cutoff is converted from a string literal, so the resulting date follows the current
        ' culture's parsing.
        Dim maximoNumFault As DateTime = "08/10/2008 00:00:00"

        Dim Confxml As New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
        objConn.ConnectionString = Mx_Def_Generales.strCon
        objConn.Open()
        Confxml.EscribirLog(Mx_Def_Generales.DirLog, "**************************************************", 1)
        Confxml.EscribirLog(Mx_Def_Generales.DirLog, "Se procede con el patch de correccion de RegEvento", 1)
        Try
            Dim sql As String = ""
            sql += "SELECT MX01_ID,MX10_ID			"
            sql += "FROM MX10_ASIGNACIONTURNO		"
            sql += "WHERE MX10_ASIGNACIONTURNO.MX10_ID IN ( "
            sql += "SELECT  MX13_REG_EVENTO.MX10_ASIGTURNO  "
            sql += "FROM MX13_REG_EVENTO			"
            sql += "WHERE (MX13_REG_EVENTO.MX13_FH1_REAL>=? "
            sql += "OR MX13_REG_EVENTO.MX13_FH2_REAL>=? OR "
            sql += "MX13_REG_EVENTO.MX13_FH3_REAL>=?) "
            sql += "AND (MX13_REG_EVENTO.MX10_ASIGTURNO<>0 or MX13_REG_EVENTO.MX10_ASIGTURNO<>null) "
            sql += "and MX13_REG_EVENTO.MX10_ASIGTURNO=MX13_REG_EVENTO.MX01_ID) "
            da = New Oledb.OleDbDataAdapter(sql, objConn)
            ' OleDb binds ? placeholders by position, not by name, so these Adds must keep the
            ' placeholders' order; all three get the same cutoff.
            da.SelectCommand.Parameters.Add("@MX13_FH1_REAL", maximoNumFault)
            da.SelectCommand.Parameters.Add("@MX13_FH2_REAL", maximoNumFault)
            da.SelectCommand.Parameters.Add("@MX13_FH3_REAL", maximoNumFault)
            da.MissingSchemaAction = MissingSchemaAction.AddWithKey
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                Confxml.EscribirLog(Mx_Def_Generales.DirLog, "Se encontraron " & dt.Rows.Count & " Registros Dañados", 1)
                Dim i As Integer = 0
                Dim dtContarRegDañados As New DataTable

                ' Each update has its own Try, so a failing row is logged and the others still
                ' run. Because i counts only successes, the log shows 2 of 3 when one row fails.
                For Each dr In dt.Rows
                    Try
                        Dim sqlregevent As String = ""
                        sqlregevent += " UPDATE MX13_REG_EVENTO "
                        sqlregevent += " SET MX13_REG_EVENTO.MX01_ID = ? , MX13_REG_EVENTO.FECHAACTUALIZACION = ?"
                        sqlregevent += " WHERE MX13_REG_EVENTO.MX10_ASIGTURNO= ?"
                        ' The WHERE clause matches on MX10_ASIGTURNO alone, so events before the
                        ' cutoff that carry this id are rewritten too.
                        Dim objcmd As New Oledb.OleDbCommand(sqlregevent, objConn)
                        objcmd.Parameters.Add("@MX01_ID", dr("MX01_ID"))
                        objcmd.Parameters.Add("@FECHAACTUALIZACION", fechaActualizacion).OleDbType = OleDb.OleDbType.Date
                        objcmd.Parameters.Add("@MX10_ASIGTURNO", dr("MX10_ID"))
                        objcmd.ExecuteNonQuery()
                        i = i + 1
                        Confxml.EscribirLog(Mx_Def_Generales.DirLog, "Se repararon " & i & " de los " & dt.Rows.Count & " Registros Dañados", 1)

                        Confxml.EscribirLog(Mx_Def_Generales.DirLog, "**************************************************", 1)

                    Catch ex As Exception
                        Confxml.EscribirLog(Mx_Def_Generales.DirLog, "ERROR existio un problema en la actualizacion", 1)
                        Confxml.EscribirLog(Mx_Def_Generales.DirLog, ex.Message, 1)
                        Confxml.EscribirLog(Mx_Def_Generales.DirLog, "**************************************************", 1)
                    End Try
                Next
            Else
                Confxml.EscribirLog(Mx_Def_Generales.DirLog, "No se encontraron registros a corregir ", 1)
                Confxml.EscribirLog(Mx_Def_Generales.DirLog, "**************************************************", 1)
            End If
        Catch ex As Exception
            Confxml.EscribirLog(Mx_Def_Generales.DirLog, "ERROR ocurrio un problema en la consulta de regevent en access", 1)
            Confxml.EscribirLog(Mx_Def_Generales.DirLog, "**************************************************", 1)
        End Try
        objConn.Close()
        objConn = Nothing
    End Sub

    ''' <summary>
    ''' Puts the string into a one-row DataTable whose only column is typed DateTime, so it is
    ''' converted on assignment and an unparsable string throws. The result is the whole DataSet XML
    ''' with inline schema, not just the date; an empty input is returned unchanged.
    ''' </summary>
    Public Function Fecha_Str(ByVal FechaHora As String) As String
        If FechaHora <> "" Then
            Dim DTable As New DataTable
            Dim DColumn As New DataColumn
            Dim DSet As New DataSet
            Dim DRow As DataRow
            Dim Swriter As New System.IO.StringWriter

            DTable.TableName = "Date"
            With DColumn
                .ColumnName = "Date"
                .DataType = System.Type.GetType("System.DateTime")
            End With

            DTable.Columns.Add(DColumn)

            DRow = DTable.NewRow
            DRow.Item("Date") = FechaHora
            DTable.Rows.Add(DRow)

            DSet.Tables.Add(DTable)
            DSet.WriteXml(Swriter, XmlWriteMode.WriteSchema)
            Return Swriter.ToString
        Else
            Return FechaHora
        End If
    End Function
End Module
