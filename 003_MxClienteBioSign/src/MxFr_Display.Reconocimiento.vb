' Identifies a captured fingerprint against every non-deleted template in MX03_HUELLA and records
' when a person's fingerprints were last used. Existe_Huella_BD sets the target template and
' tolerance on oReconocimiento. It then compares each stored template in turn, sums match scores
' per person and finger, and returns the person with the highest total, or 0. ActualizaFHUsoHUella
' stamps the use time on all of one person's template rows. Both methods work on the caller's open
' connection and log through MxCL_ConfXML.
Imports MxStdBioSign
Imports PrilaVia.Definiciones_Generales
Imports MxClienteBioSign.Definiciones_Generales
Imports adodb
Partial Public Class MxFr_Display
    Inherits MxFr_Display3
#Region " Todo los Metodos Usados"
    ''' <summary>
    ''' Returns the MX01_ID of the best match, or 0 when no stored template matches. Scores are kept
    ''' per person-and-finger key rather than per person, so two fingers of the same person compete
    ''' as separate entries.
    ''' </summary>
    Private Function Existe_Huella_BD(ByVal Template As TTemplate, ByRef cnBaseAux As OleDb.OleDbConnection) As Long
        Dim _TemplateBuscado As TTemplate
        Dim Tiempo As Integer
        Dim ConfXML As MxCL_ConfXML
        Dim comando As OleDb.OleDbCommand
        Dim ClsPuntaje As MxCl_PuntajeHuella
        Dim objReader As OleDb.OleDbDataReader
        Dim Puntaje As Double
        Dim lngResultado As Boolean
        Dim ValorePersonaID As Long = 0
        Dim TiempoReconocimiento As Double
        Dim PuntajeHuella As Long
        Dim ColdePuntajes As New SortedList
        Dim sql As String
        Dim FechaHra As DateTime
        Dim Huellas As Long
        ' Asigna la Huella que se quiere reconocer
        _TemplateBuscado = Template
        Huellas = 0
        ConfXML = New MxCL_ConfXML(FileConf)
        TiempoReconocimiento = 0
        FechaHra = Now
        ConfXML.EscribirLog(DirLog, "------------------------------------------------------", 1)
        ConfXML.EscribirLog(DirLog, "Fecha Hora Servidor: " & FechaHoraReal(), 1)
        ConfXML.EscribirLog(DirLog, "Se inicia el reconocimiento en la base de datos.", 1)
        ' Asigna el umbral para la identificacion
        oReconocimiento.TemplateBuscado(_TemplateBuscado, Tolerancia)
        sql = " SELECT mx03_id,MX01_ID,MX03_HUELLA,MX03_IDDEDO  " & _
              "  FROM   MX03_HUELLA                              " & _
              " WHERE  FECHAELIMINACION IS NULL                 "

        comando = New OleDb.OleDbCommand(sql, cnBaseAux)
        objReader = comando.ExecuteReader()
        ' Identificacion del Template
        Dim template2 As New TTemplate

        ' Busca si hay algun template de validacion
        Do While objReader.Read = True
            ' template2 is reused for every row; only its tpt bytes are replaced before comparing
            ' against the target set above.
            template2.tpt = CType(objReader.Item("MX03_HUELLA"), Byte())
            lngResultado = oReconocimiento.IdentificaTemplates(template2, PuntajeHuella)
            Huellas += 1
            If lngResultado = True Then
                ' The key joins MX01_ID and MX03_IDDEDO with a comma. The first match creates an
                ' entry with count 1, and later matches for the same key add their score and
                ' increment the count.
                If ColdePuntajes.Contains(objReader.Item("MX01_ID") & "," & objReader.Item("MX03_IDDEDO")) = False Then
                    ClsPuntaje = New MxCl_PuntajeHuella
                    ClsPuntaje.IdPersona = objReader.Item("MX01_ID")
                    ClsPuntaje.IdDedo = objReader.Item("MX03_IDDEDO")
                    ClsPuntaje.PuntajeAcumulado = PuntajeHuella
                    ClsPuntaje.NumEncuentro = 1
                    ConfXML.EscribirLog(DirLog, "Reconocio Persona ID: " & objReader.Item("MX01_ID") & ", Dedo:" & objReader.Item("MX03_IDDEDO") & ", Num. Encuentro:" & ClsPuntaje.NumEncuentro & ", Puntaje: " & PuntajeHuella, 1)
                    ColdePuntajes.Add(objReader.Item("MX01_ID") & "," & objReader.Item("MX03_IDDEDO"), ClsPuntaje)
                Else
                    ClsPuntaje = ColdePuntajes.Item(objReader.Item("MX01_ID") & "," & objReader.Item("MX03_IDDEDO"))
                    ClsPuntaje.PuntajeAcumulado += PuntajeHuella
                    ClsPuntaje.NumEncuentro += 1
                    ConfXML.EscribirLog(DirLog, "Reconocio Persona ID: " & objReader.Item("MX01_ID") & ", Dedo:" & objReader.Item("MX03_IDDEDO") & ", Num. Encuentro:" & ClsPuntaje.NumEncuentro & ", Puntaje: " & PuntajeHuella, 1)
                End If
            End If
        Loop

        objReader.Close()
        comando = Nothing

        Dim FechaHraFinal As DateTime = Now

        Dim Ellapsed As TimeSpan = (FechaHraFinal.Subtract(FechaHra))
        ' Elapsed wall-clock time of the query and all comparisons, in whole milliseconds, used
        ' only for the log line.
        Tiempo = CInt(Ellapsed.TotalMilliseconds)
        TiempoReconocimiento += Tiempo

        ConfXML.EscribirLog(DirLog, "Tiempo Reconocimiento: " & TiempoReconocimiento & "ms , en un Universo de: " & Huellas & " huellas", 1)

        ' Picks the highest accumulated score. Because the test is <=, a later entry in the
        ' SortedList's text key order wins a tie, and an entry with total 0 can still be chosen.
        ' Example: key 7,1 with matches of 40 and 50 (total 90) and key 9,2 with one match of 80
        ' give person 7.
        Puntaje = 0
        For Each ClsPuntaje In ColdePuntajes.GetValueList
            If Puntaje <= ClsPuntaje.PuntajeAcumulado Then
                Puntaje = ClsPuntaje.PuntajeAcumulado
                ValorePersonaID = ClsPuntaje.IdPersona
            End If
        Next
        ColdePuntajes = Nothing
        template2 = Nothing

        If ValorePersonaID > 0 Then
            ConfXML.EscribirLog(DirLog, "El resultado del Reconocimiento Fue la Persona ID: " & ValorePersonaID, 1)
            ConfXML.EscribirLog(DirLog, "Con un puntaje total acumulado de: " & Puntaje, 1)
        Else
            ConfXML.EscribirLog(DirLog, "No fue posible identificar la huella en la Base de Datos.", 1)
        End If
        ConfXML = Nothing
        objReader = Nothing
        Return ValorePersonaID
    End Function
    ''' <summary>
    ''' Sets MX03_FHUSOHUELLA to the current real time on every template row of the person. OleDb
    ''' binds the ? placeholders by position, so the parameters must be added in statement order,
    ''' and the date is passed as dd/MM/yyyy HH:mm:ss text. Failures are logged and not rethrown, so
    ''' the caller continues.
    ''' </summary>
    Private Sub ActualizaFHUsoHUella(ByVal IDPersonaAux As Long, ByRef cnBaseAux As OleDb.OleDbConnection)

        Dim cmdActualizaFHuellas As OleDb.OleDbCommand
        Dim sqlActualizaFHUsoHUella As String

        Dim FechaAct As Date


        sqlActualizaFHUsoHUella = ""
        sqlActualizaFHUsoHUella = " Update MX03_HUELLA  " & _
                                    " Set MX03_FHUSOHUELLA=? " & _
                                    " Where MX01_ID= ?"
        Try
            ' Actualizar fechas de uso de huella
            cmdActualizaFHuellas = New OleDb.OleDbCommand(sqlActualizaFHUsoHUella, cnBaseAux)
            FechaAct = FechaHoraReal()
            cmdActualizaFHuellas.Parameters.Add("MX03_FHUSOHUELLA", Format(FechaAct, "dd/MM/yyyy HH:mm:ss"))
            cmdActualizaFHuellas.Parameters.Add("MX01_ID", IDPersonaAux)
            cmdActualizaFHuellas.ExecuteNonQuery()
            cmdActualizaFHuellas = Nothing
        Catch ex As Exception
            Dim Mxdef As New MxCL_ConfXML(FileConf)
            Mxdef.EscribirLog(DirLog, "-", 1)
            Mxdef.EscribirLog(DirLog, "Error al registrar ultima fecha de uso de huellas", 1)
            Mxdef.EscribirLog(DirLog, "Error : " & ex.Message, 1)
            Mxdef = Nothing
        End Try
    End Sub

#End Region
End Class
