' Works out which of a row's four time slots (MX13_FH1 to MX13_FH4) may be filled next, and
' whether a new mark comes too soon after an earlier one. Rows where both mx13_fh2_turno and
' mx13_fh3_turno are null use only FH1 and FH4. proceso_decisionSecuencia calls
' verifica_secuenciaMarca, and asegurar_Marcacion checks a slot that is already filled; when
' either one rejects the mark it builds a collection of button codes, passes it to Botonera, and
' calls ApagaTimerAccion. ultima_Marcacion and marcacion_Cercana are separate helpers that read a
' table or compare time strings.
Option Strict Off
Option Explicit On

Partial Public Class MxFr_Display2
    Inherits MxFr_Display3

#Region "Declaraciones  Varias  : "

    ''' <summary>
    ''' Shows the buttons panel, then disables all four buttons before turning some back on, so only
    ''' the codes in colBotones stay enabled. E maps to btnEntrada, SC to BtnSalColacion, EC to
    ''' BtnEntColacion and S to BtnSalida. Unknown codes are ignored, and an empty collection leaves
    ''' every button disabled. No value is assigned to the function result.
    ''' </summary>
    Private Function Botonera(ByVal colBotones As Collection)
        switch_Paneles(Panel_Activo.Panel_Botones)
        btnEntrada.Enabled = False
        BtnSalColacion.Enabled = False
        BtnEntColacion.Enabled = False
        BtnSalida.Enabled = False

        Dim btn_act As String
        For Each btn_act In colBotones
            Select Case btn_act
                Case "E"
                    btnEntrada.Enabled = True
                Case "SC"
                    BtnSalColacion.Enabled = True
                Case "EC"
                    BtnEntColacion.Enabled = True
                Case "S"
                    BtnSalida.Enabled = True
            End Select
        Next
    End Function
    ''' <summary>
    ''' Returns False when the slot just before MarcaActual is filled and FechaHoraMarca is no later
    ''' than that slot plus Lapso minutes. Example: MX13_FH3 is 13:00 and Lapso is 5. A mark at
    ''' 13:04 gives 13:05 &gt;= 13:04, so the result is False; a mark at 13:06 gives True. MX13_FH1,
    ''' any other name, or a null previous slot gives True.
    ''' </summary>
    Private Function esta_dentro_marcacion(ByRef objFila As DataRow, ByVal MarcaActual As String, ByVal FechaHoraMarca As Date, ByVal Lapso As Long) As Boolean
        Dim Resultado As Boolean = True
        ' The name is upper-cased, so lower-case names such as those from ultima_Marcacion still
        ' match.
        Select Case UCase(MarcaActual)
            Case "MX13_FH4"
                If Not IsDBNull(objFila.Item("MX13_FH3")) Then
                    Dim fh3 As Date = CDate(objFila.Item("MX13_FH3"))
                    If fh3.AddMinutes(Lapso) >= FechaHoraMarca Then
                        Resultado = False
                    End If
                End If
            Case "MX13_FH3"
                If Not IsDBNull(objFila.Item("MX13_FH2")) Then
                    Dim fh3 As Date = CDate(objFila.Item("MX13_FH2"))
                    If fh3.AddMinutes(Lapso) >= FechaHoraMarca Then
                        Resultado = False
                    End If
                End If
            Case "MX13_FH2"
                If Not IsDBNull(objFila.Item("MX13_FH1")) Then
                    Dim fh3 As Date = CDate(objFila.Item("MX13_FH1"))
                    If fh3.AddMinutes(Lapso) >= FechaHoraMarca Then
                        Resultado = False
                    End If
                End If
        End Select
        Return Resultado
    End Function
    ''' <summary>
    ''' Returns True only when verifica_secuenciaMarca finds the previous slot empty. In that case
    ''' it has already shown the buttons panel with the allowed choices, so the caller should not
    ''' record MarcaActual. MX13_FH1 never fails the sequence check, so its empty case is never
    ''' reached here.
    ''' </summary>
    Private Function proceso_decisionSecuencia(ByRef objFila As DataRow, ByVal MarcaActual As String) As Boolean
        Dim Resultado As Boolean = False
        If Not verifica_secuenciaMarca(objFila, MarcaActual) Then
            Dim coleccionBotones As New Collection
            switch_Paneles(Panel_Activo.Panel_Botones)

            ' Both IsDBNull calls always run, because And does not short-circuit; either way, both
            ' turno columns must exist in the row.
            If (IsDBNull(objFila.Item("mx13_fh2_turno")) And IsDBNull(objFila.Item("mx13_fh3_turno"))) Then
                'aqui entra cuando el trabajo tiene uns sola marca
                Select Case UCase(MarcaActual)  'botonera de entrada y salida
                    Case "MX13_FH4"
                        coleccionBotones.Add("S")
                        coleccionBotones.Add("E")
                End Select
            Else
                'aqui entra cuando el trabjo tiene mas de una marca
                Select Case UCase(MarcaActual)  'botonera de entrada y salida
                    ' Each earlier slot that is still empty adds its own button. Example: FH4 with
                    ' fh2 and fh1 both null gives S, EC, SC and E. The E button is added only when
                    ' fh2 is also null, because it sits inside the fh2 check.
                    Case "MX13_FH4"
                        coleccionBotones.Add("S")
                        coleccionBotones.Add("EC")
                        If IsDBNull(objFila.Item("mx13_fh2")) Then
                            coleccionBotones.Add("SC")

                            If IsDBNull(objFila.Item("mx13_fh1")) Then
                                coleccionBotones.Add("E")
                            End If
                        End If
                    ' FH3 reaches this point only when fh2 is null, so SC is always offered and E
                    ' depends on fh1.
                    Case "MX13_FH3"
                        coleccionBotones.Add("S")
                        coleccionBotones.Add("EC")
                        coleccionBotones.Add("SC")
                        If IsDBNull(objFila.Item("mx13_fh1")) Then
                            coleccionBotones.Add("E")
                        End If
                    Case "MX13_FH2"
                        coleccionBotones.Add("S")
                        coleccionBotones.Add("EC")
                        coleccionBotones.Add("SC")
                        coleccionBotones.Add("E")
                    Case "MX13_FH1"
                End Select
            End If
            ' The buttons must be enabled before ApagaTimerAccion is called, matching the order
            ' used in asegurar_Marcacion.
            Botonera(coleccionBotones)
            ApagaTimerAccion()
            Resultado = True
        End If
        Return Resultado
    End Function
    ''' <summary>
    ''' Returns False when the slot that must come before MarcaActual is still null. With a single
    ''' mark per row, FH4 needs FH1. Otherwise FH4 needs FH3, FH3 needs FH2 and FH2 needs FH1. Any
    ''' other name, including mx13_fh1, returns True.
    ''' </summary>
    Private Function verifica_secuenciaMarca(ByRef objFila As DataRow, ByVal MarcaActual As String) As Boolean
        Dim Resultado As Boolean = True

        If (IsDBNull(objFila.Item("mx13_fh2_turno")) And IsDBNull(objFila.Item("mx13_fh3_turno"))) Then
            'aqui entra cuando el trbajo tiene una sola marca
            Select Case LCase(MarcaActual)
                Case "mx13_fh4"
                    If IsDBNull(objFila.Item("mx13_fh1")) Then
                        Resultado = False
                    End If
            End Select
        Else
            'aqui entra cuando el trabajo tiene mas de una marca
            Select Case LCase(MarcaActual)
                Case "mx13_fh4"
                    If IsDBNull(objFila.Item("mx13_fh3")) Then
                        Resultado = False
                    End If
                Case "mx13_fh3"
                    If IsDBNull(objFila.Item("mx13_fh2")) Then
                        Resultado = False
                    End If
                Case "mx13_fh2"
                    If IsDBNull(objFila.Item("mx13_fh1")) Then
                        Resultado = False
                    End If
            End Select
        End If
        Return Resultado
    End Function
    ''' <summary>
    ''' Checks only the first row, from FH4 down to FH1, and returns the lower-case name of the
    ''' highest slot that is not null. It returns an empty string when the table has no rows or all
    ''' four slots are null.
    ''' </summary>
    Private Function ultima_Marcacion(ByRef objData As DataTable) As String
        Dim Resultado As String = ""

        If objData.Rows.Count > 0 Then
            If Not IsDBNull(objData.Rows(0).Item("mx13_fh4")) Then
                Resultado = "mx13_fh4"
            ElseIf Not IsDBNull(objData.Rows(0).Item("mx13_fh3")) Then
                Resultado = "mx13_fh3"
            ElseIf Not IsDBNull(objData.Rows(0).Item("mx13_fh2")) Then
                Resultado = "mx13_fh2"
            ElseIf Not IsDBNull(objData.Rows(0).Item("mx13_fh1")) Then
                Resultado = "mx13_fh1"
            End If
        End If
        Return Resultado
    End Function
    ''' <summary>
    ''' First decides whether the slot for Marca_Actual is already filled (Salida→FH4,
    ''' Entrada_Colacion→FH3, Salida_Colacion→FH2, Entrada→FH1). If it is empty, or Marca_Actual
    ''' keeps its default Marcacion_Nula, the result is False. It returns True only after it has
    ''' shown a button set for the later slots.
    ''' </summary>
    Private Function asegurar_Marcacion(ByRef objFila As DataRow, ByVal FechaHora As Date, Optional ByVal Tiempo_Marca As Long = 0, Optional ByVal Marca_Actual As Horarios_Marcacion = Horarios_Marcacion.Marcacion_Nula) As Boolean
        Dim Retorno As Boolean
        Dim Resultado As Boolean = True
        Retorno = False
        Select Case Marca_Actual
            Case Horarios_Marcacion.Marcacion_Salida
                If Not IsDBNull(objFila.Item("MX13_FH4")) Then
                    Resultado = False
                End If
            Case Horarios_Marcacion.Marcacion_Entrada_Colacion
                If Not IsDBNull(objFila.Item("MX13_FH3")) Then
                    Resultado = False
                End If
            Case Horarios_Marcacion.Marcacion_Salida_Colacion
                If Not IsDBNull(objFila.Item("MX13_FH2")) Then
                    Resultado = False
                End If
            Case Horarios_Marcacion.Marcacion_Entrada
                If Not IsDBNull(objFila.Item("MX13_FH1")) Then
                    Resultado = False
                End If
        End Select

        ' Resultado False here means the slot is already filled; only that case can build a button
        ' set.
        If Not Resultado Then
            Select Case Marca_Actual    'botonera de entrada y salida
                Case Horarios_Marcacion.Marcacion_Salida
                    Retorno = False
                Case Horarios_Marcacion.Marcacion_Entrada_Colacion
                    ' The filled slot must be at least Tiempo_Marca minutes old. Example: FH3 at
                    ' 13:00 and Tiempo_Marca 10 gives 13:10, so FechaHora 13:12 passes and 13:05
                    ' returns False.
                    If CDate(objFila.Item("MX13_FH3")).AddMinutes(Tiempo_Marca) <= FechaHora Then
                        If IsDBNull(objFila.Item("MX13_FH4")) Then
                            switch_Paneles(Panel_Activo.Panel_Botones)
                            Dim coleccionBotones As New Collection
                            If IsDBNull(objFila.Item("MX13_FH4")) Then
                                coleccionBotones.Add("S")
                            End If
                            Botonera(coleccionBotones)
                            ApagaTimerAccion()
                            Retorno = True
                        Else
                            Retorno = False
                        End If
                    Else
                        Retorno = False
                    End If
                Case Horarios_Marcacion.Marcacion_Salida_Colacion
                    ' Example: FH2 at 13:00, Tiempo_Marca 10, FechaHora 13:15, with FH3 and FH4
                    ' null, offers S and EC and returns True.
                    If CDate(objFila.Item("MX13_FH2")).AddMinutes(Tiempo_Marca) <= FechaHora Then
                        If IsDBNull(objFila.Item("MX13_FH4")) Or IsDBNull(objFila.Item("MX13_FH3")) Then
                            switch_Paneles(Panel_Activo.Panel_Botones)
                            Dim coleccionBotones As New Collection
                            If IsDBNull(objFila.Item("MX13_FH4")) Then
                                coleccionBotones.Add("S")
                            Else
                                ' Once FH4 is filled and at least Tiempo_Marca minutes old, the
                                ' function leaves with False, even though the buttons panel was
                                ' already switched in. A more recent FH4 simply adds no S.
                                If CDate(objFila.Item("MX13_FH4")).AddMinutes(Tiempo_Marca) <= FechaHora Then
                                    Retorno = False
                                    Exit Function
                                End If
                            End If

                            If IsDBNull(objFila.Item("MX13_FH3")) Then
                                coleccionBotones.Add("EC")
                            Else
                                If CDate(objFila.Item("MX13_FH3")).AddMinutes(Tiempo_Marca) <= FechaHora Then
                                    Retorno = False
                                    Exit Function
                                End If
                            End If
                            Botonera(coleccionBotones)
                            ApagaTimerAccion()
                            Retorno = True
                        Else
                            Retorno = False
                        End If
                    Else
                        Retorno = False
                    End If
                Case Horarios_Marcacion.Marcacion_Entrada
                    If CDate(objFila.Item("MX13_FH1")).AddMinutes(Tiempo_Marca) <= FechaHora Then
                        ' Same pattern as the lunch-exit case, extended to three later slots. Each
                        ' null slot adds its button (S, EC, SC), and any filled later slot that is
                        ' at least Tiempo_Marca minutes old ends the check with False.
                        If IsDBNull(objFila.Item("MX13_FH4")) Or IsDBNull(objFila.Item("MX13_FH3")) Or IsDBNull(objFila.Item("MX13_FH2")) Then
                            switch_Paneles(Panel_Activo.Panel_Botones)
                            Dim coleccionBotones As New Collection
                            If IsDBNull(objFila.Item("MX13_FH4")) Then
                                coleccionBotones.Add("S")
                            Else
                                If CDate(objFila.Item("MX13_FH4")).AddMinutes(Tiempo_Marca) <= FechaHora Then
                                    Retorno = False
                                    Exit Function
                                End If
                            End If

                            If IsDBNull(objFila.Item("MX13_FH3")) Then
                                coleccionBotones.Add("EC")
                            Else
                                If CDate(objFila.Item("MX13_FH3")).AddMinutes(Tiempo_Marca) <= FechaHora Then
                                    Retorno = False
                                    Exit Function
                                End If
                            End If

                            If IsDBNull(objFila.Item("MX13_FH2")) Then
                                coleccionBotones.Add("SC")
                            Else
                                If CDate(objFila.Item("MX13_FH2")).AddMinutes(Tiempo_Marca) <= FechaHora Then
                                    Retorno = False
                                    Exit Function
                                End If
                            End If
                            Botonera(coleccionBotones)
                            ApagaTimerAccion()
                            Retorno = True
                        Else
                            Retorno = False
                        End If
                    Else
                        Retorno = False
                    End If
            End Select
        Else
            Retorno = False
        End If
        Return Retorno
    End Function
    ''' <summary>
    ''' Picks whichever bound, FechaMarcaInf or FechaMarcaSup, is nearer in minutes to FechaMarca; a
    ''' tie goes to the lower bound. When Min_Sensibilidad is greater than zero, the chosen distance
    ''' must also be within it, otherwise the result is Marcacion_Nula.
    ''' </summary>
    Private Function marcacion_Cercana(ByVal FechaMarcaInf As String, ByVal FechaMarcaSup As String, ByVal FechaMarca As String, Optional ByVal Min_Sensibilidad As Long = 0) As Decision_Marca
        Dim Dif_Superior, Dif_Inferior As Long
        Dim Resultado As Decision_Marca

        Dif_Superior = 0
        Dif_Inferior = 0
        Resultado = Decision_Marca.Marcacion_Nula


        ' A blank bound or mark leaves its difference at 0, so a blank lower bound usually makes
        ' the lower side win with distance 0.
        If Not (FechaMarcaInf.Trim = "" Or FechaMarca.Trim = "") Then
            ' This difference is negative when the mark falls before the lower bound, and a
            ' negative difference still wins the comparison and passes the sensitivity test.
            Dif_Inferior = DateDiff(DateInterval.Minute, CDate(FechaMarcaInf), CDate(FechaMarca))
        End If

        If Not (FechaMarcaSup.Trim = "" Or FechaMarca.Trim = "") Then
            Dif_Superior = DateDiff(DateInterval.Minute, CDate(FechaMarca), CDate(FechaMarcaSup))
        End If

        ' Example: Inf 08:00, Sup 17:00, mark 08:20 give Dif_Inferior 20 and Dif_Superior 520.
        ' That picks the lower bound, which is kept with Min_Sensibilidad 30 and becomes
        ' Marcacion_Nula with 15.
        If Dif_Superior >= Dif_Inferior Then
            Resultado = IIf(Min_Sensibilidad = 0, Decision_Marca.Marcacion_Inferior, IIf(Dif_Inferior <= Min_Sensibilidad, Decision_Marca.Marcacion_Inferior, Decision_Marca.Marcacion_Nula))
        Else
            Resultado = IIf(Min_Sensibilidad = 0, Decision_Marca.Marcacion_Superior, IIf(Dif_Superior <= Min_Sensibilidad, Decision_Marca.Marcacion_Superior, Decision_Marca.Marcacion_Nula))
        End If

        Return Resultado
    End Function

#End Region

#Region " Código generado por el Diseñador de Windows Forms "



#Region "Declaración de Variables : "


#Region "Componentes : "
#End Region

#End Region


#End Region

End Class
