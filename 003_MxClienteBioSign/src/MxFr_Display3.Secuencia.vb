' Decides which punch (attendance mark) comes next for a person's day row, whose four time columns
' MX13_FH1 to MX13_FH4 are meant to be filled in that order. The sequence checks, the minimum-gap
' checks and the nearest-bound choice each test the row against one candidate column. When a check
' decides the user must choose, it builds a collection of button codes, passes it to Botonera to
' show the button panel with only those buttons enabled, and then calls ApagaTimerAccion.
' ultima_Marcacion reports the latest filled column. The methods share no state except the form's
' panels and four buttons.
Imports System.IO.IsolatedStorage
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports ADODB
Imports office = Microsoft.Office.Interop.Excel
Imports Microsoft.VisualBasic
Imports MxStdBioSign

Partial Public Class MxFr_Display3
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' The four buttons below correspond to the codes Botonera reads: "E" for btnEntrada, "SC" for
    ''' BtnSalColacion, "EC" for BtnEntColacion and "S" for BtnSalida.
    ''' </summary>
    Friend WithEvents btnEntrada As System.Windows.Forms.Button
    Friend WithEvents BtnSalColacion As System.Windows.Forms.Button
    Friend WithEvents BtnEntColacion As System.Windows.Forms.Button
    Friend WithEvents BtnSalida As System.Windows.Forms.Button
 
#End Region


    ''' <summary>
    ''' Switches to the button panel and disables all four buttons first, so only codes present in
    ''' colBotones end up enabled. Unknown codes are ignored, and an empty collection leaves every
    ''' button disabled. Duplicate codes are harmless. No value is assigned to the function's
    ''' result.
    ''' </summary>
    Private Function Botonera(ByVal colBotones As Collection)
        switch_Paneles(Panel_Activo.Panel_Botones)
        Me.btnEntrada.Enabled = False
        Me.BtnSalColacion.Enabled = False
        Me.BtnEntColacion.Enabled = False
        Me.BtnSalida.Enabled = False
        Dim TipoBtn As String
        For Each TipoBtn In colBotones
            Select Case TipoBtn
                Case "E"
                    Me.btnEntrada.Enabled = True
                Case "SC"
                    Me.BtnSalColacion.Enabled = True
                Case "EC"
                    Me.BtnEntColacion.Enabled = True
                Case "S"
                    Me.BtnSalida.Enabled = True
            End Select
        Next
    End Function

    ''' <summary>
    ''' Returns False when the new mark falls within Lapso minutes after the column just before
    ''' MarcaActual. For example, with MX13_FH3 at 13:00, Lapso 10 and a MX13_FH4 mark at 13:05,
    ''' 13:10 &gt;= 13:05 gives False. It returns True when the previous column is null, when the
    ''' gap is larger, and for any other column name, including MX13_FH1.
    ''' </summary>
    Private Function esta_dentro_marcacion(ByRef objFila As DataRow, ByVal MarcaActual As String, ByVal FechaHoraMarca As Date, ByVal Lapso As Long) As Boolean
        Dim Marca_Bkwards As Date
        esta_dentro_marcacion = True

        ' UCase makes the column name match regardless of the caller's casing.
        Select Case UCase(MarcaActual)
            Case "MX13_FH4"
                If Not IsDBNull(objFila.Item("MX13_FH3")) Then
                    Marca_Bkwards = CDate(objFila.Item("MX13_FH3"))
                    If Marca_Bkwards.AddMinutes(Lapso) >= FechaHoraMarca Then
                        esta_dentro_marcacion = False
                    End If
                End If
            Case "MX13_FH3"
                If Not IsDBNull(objFila.Item("MX13_FH2")) Then
                    Marca_Bkwards = CDate(objFila.Item("MX13_FH2"))
                    If Marca_Bkwards.AddMinutes(Lapso) >= FechaHoraMarca Then
                        esta_dentro_marcacion = False
                    End If
                End If
            Case "MX13_FH2"
                If Not IsDBNull(objFila.Item("MX13_FH1")) Then
                    Marca_Bkwards = CDate(objFila.Item("MX13_FH1"))
                    If Marca_Bkwards.AddMinutes(Lapso) >= FechaHoraMarca Then
                        esta_dentro_marcacion = False
                    End If
                End If
        End Select
    End Function

    ''' <summary>
    ''' Acts only when verifica_secuenciaMarca reports a skipped step. It then offers buttons for
    ''' the marks that could be meant, shows them and stops the action timer, and returns True so
    ''' the caller knows the user is being asked. If the sequence is valid, it returns False and
    ''' leaves the screen unchanged.
    ''' </summary>
    Private Function proceso_decisionSecuencia(ByRef objFila As DataRow, ByVal MarcaActual As String) As Boolean
        proceso_decisionSecuencia = False
        If Not verifica_secuenciaMarca(objFila, MarcaActual) Then
            Dim Colbotones As New Collection
            switch_Paneles(Panel_Activo.Panel_Botones)
            ' Both shift columns null is treated as a day with no lunch marks, so only the final
            ' mark (exit or entry) is offered. For any other MarcaActual, Colbotones stays empty
            ' and Botonera disables every button.
            If IsDBNull(objFila("mx13_fh2_turno")) And IsDBNull(objFila("mx13_fh3_turno")) Then
                Select Case UCase(MarcaActual)
                    Case "MX13_FH4"
                        Colbotones.Add("S")
                        Colbotones.Add("E")
                End Select
            Else
                Select Case UCase(MarcaActual)
                    ' A MX13_FH4 mark with MX13_FH3 missing always offers S and EC. SC and E are
                    ' added only for the earlier columns that are still empty.
                    Case "MX13_FH4"
                        Colbotones.Add("S")
                        Colbotones.Add("EC")
                        If IsDBNull(objFila("mx13_fh2")) Then
                            Colbotones.Add("SC")
                        End If
                        If IsDBNull(objFila("mx13_fh1")) Then
                            Colbotones.Add("E")
                        End If
                    Case "MX13_FH3"
                        Colbotones.Add("S")
                        Colbotones.Add("EC")
                        Colbotones.Add("SC")
                        If IsDBNull(objFila("mx13_fh1")) Then
                            Colbotones.Add("E")
                        End If
                    Case "MX13_FH2"
                        Colbotones.Add("S")
                        Colbotones.Add("EC")
                        Colbotones.Add("SC")
                        Colbotones.Add("E")
                    ' MX13_FH1 never fails the sequence check, so this branch is not reached
                    ' through verifica_secuenciaMarca and adds no buttons.
                    Case "MX13_FH1"
                End Select
            End If
            Botonera(Colbotones)
            ApagaTimerAccion()
            proceso_decisionSecuencia = True
        End If
    End Function

    ''' <summary>
    ''' Returns False when the column immediately before MarcaActual is null, meaning a step would
    ''' be skipped. On days without lunch shift columns, only MX13_FH4 is checked, and it requires
    ''' just MX13_FH1. Any other column, or an unknown name, yields True.
    ''' </summary>
    Private Function verifica_secuenciaMarca(ByRef objFila As DataRow, ByVal MarcaActual As String) As Boolean
        verifica_secuenciaMarca = True
        If IsDBNull(objFila("mx13_fh2_turno")) And IsDBNull(objFila("mx13_fh3_turno")) Then
            Select Case LCase(MarcaActual)
                Case "mx13_fh4"
                    If IsDBNull(objFila("mx13_fh1")) Then
                        verifica_secuenciaMarca = False
                    End If
            End Select
        Else
            Select Case LCase(MarcaActual)
                Case "mx13_fh4"
                    If IsDBNull(objFila("mx13_fh3")) Then
                        verifica_secuenciaMarca = False
                    End If
                Case "mx13_fh3"
                    If IsDBNull(objFila("mx13_fh2")) Then
                        verifica_secuenciaMarca = False
                    End If
                Case "mx13_fh2"
                    If IsDBNull(objFila("mx13_fh1")) Then
                        verifica_secuenciaMarca = False
                    End If
            End Select
        End If

    End Function


    ''' <summary>
    ''' Only the first row of objData is read. An empty table, or a row with all four columns null,
    ''' gives an empty string.
    ''' </summary>
    Private Function ultima_Marcacion(ByRef objData As DataTable) As String
        'funcion que obtiene la ultima marcacion realizada por el funcionario.
        ultima_Marcacion = ""
        If objData.Rows.Count > 0 Then
            ' Checking from MX13_FH4 down returns the highest filled column even if a lower one is
            ' null. A row with only MX13_FH3 set returns "mx13_fh3".
            If Not IsDBNull(objData.Rows(0).Item("mx13_fh4")) Then
                ultima_Marcacion = "mx13_fh4"
                Exit Function
            End If
            If Not IsDBNull(objData.Rows(0).Item("mx13_fh3")) Then
                ultima_Marcacion = "mx13_fh3"
                Exit Function
            End If
            If Not IsDBNull(objData.Rows(0).Item("mx13_fh2")) Then
                ultima_Marcacion = "mx13_fh2"
                Exit Function
            End If
            If Not IsDBNull(objData.Rows(0).Item("mx13_fh1")) Then
                ultima_Marcacion = "mx13_fh1"
                Exit Function
            End If
        End If


    End Function

    ''' <summary>
    ''' Handles a mark whose column is already filled. It returns True only after showing buttons
    ''' for the marks that could still be intended. Every other case returns False, including a null
    ''' target column and the default Marcacion_Nula. Tiempo_Marca is the minimum number of minutes
    ''' that must pass since an existing mark before an alternative is offered.
    ''' </summary>
    Private Function asegurar_Marcacion(ByRef objFila As DataRow, ByVal FechaHora As Date, Optional ByVal Tiempo_Marca As Long = 0, Optional ByVal Marca_Actual As Horarios_Marcacion = Horarios_Marcacion.Marcacion_Nula) As Boolean

        Dim Seguir_Proceso As Boolean = True
        asegurar_Marcacion = False

        Select Case Marca_Actual
            Case Horarios_Marcacion.Marcacion_Salida
                If Not IsDBNull(objFila.Item("MX13_FH4")) Then
                    Seguir_Proceso = False
                End If
            Case Horarios_Marcacion.Marcacion_Entrada_Colacion
                If Not IsDBNull(objFila.Item("MX13_FH3")) Then
                    Seguir_Proceso = False
                End If
            Case Horarios_Marcacion.Marcacion_Salida_Colacion
                If Not IsDBNull(objFila.Item("MX13_FH2")) Then
                    Seguir_Proceso = False
                End If
            Case Horarios_Marcacion.Marcacion_Entrada
                If Not IsDBNull(objFila.Item("MX13_FH1")) Then
                    Seguir_Proceso = False
                End If
        End Select

        ' Seguir_Proceso is still True when the target column is empty, so the mark needs no
        ' re-routing and the function returns False.
        If Not Seguir_Proceso Then
            Select Case Marca_Actual
                ' An already-filled MX13_FH4 has no later mark to offer instead.
                Case Horarios_Marcacion.Marcacion_Salida
                    asegurar_Marcacion = False
                Case Horarios_Marcacion.Marcacion_Entrada_Colacion
                    ' With Tiempo_Marca 5 and MX13_FH3 at 13:00, a mark at 13:04 returns False,
                    ' while a mark at 13:05 or later offers S if MX13_FH4 is still empty.
                    If CDate(objFila.Item("MX13_FH3")).AddMinutes(Tiempo_Marca) <= FechaHora Then
                        'Evaluamos la posibilidad que quiera marcar Salida
                        If IsDBNull(objFila.Item("MX13_FH4")) Then
                            switch_Paneles(Panel_Activo.Panel_Botones)
                            Dim ColBtn As New Collection
                            If IsDBNull(objFila.Item("MX13_FH4")) Then
                                ColBtn.Add("S") 'Botones que pide habilitar el funcionario sobre el horario
                            End If
                            Botonera(ColBtn)
                            ApagaTimerAccion()
                            asegurar_Marcacion = True

                        Else
                            asegurar_Marcacion = False
                        End If
                    Else
                        asegurar_Marcacion = False
                    End If
                Case Horarios_Marcacion.Marcacion_Salida_Colacion
                    If CDate(objFila.Item("MX13_FH2")).AddMinutes(Tiempo_Marca) <= FechaHora Then

                        ' Offers S and EC for whichever of MX13_FH4 and MX13_FH3 are empty. If a
                        ' filled one is at least Tiempo_Marca minutes old, the function returns
                        ' False after switch_Paneles has run but without calling Botonera or
                        ' ApagaTimerAccion.
                        If IsDBNull(objFila.Item("MX13_FH4")) Or IsDBNull(objFila.Item("MX13_FH3")) Then
                            switch_Paneles(Panel_Activo.Panel_Botones)
                            Dim ColBtn As New Collection
                            If IsDBNull(objFila.Item("MX13_FH4")) Then
                                ColBtn.Add("S") 'Botones que pide habilitar el funcionario sobre el horario
                            Else
                                'Evaluamos tiempo para permitir marcar una salida
                                If CDate(objFila.Item("MX13_FH4")).AddMinutes(Tiempo_Marca) <= FechaHora Then
                                    Return False
                                End If
                            End If
                            If IsDBNull(objFila.Item("MX13_FH3")) Then
                                ColBtn.Add("EC") 'Botones que pide habilitar el funcionario sobre el horario
                            Else
                                'Evaluamos tiempo para permitir marcar una entrada colacion
                                If CDate(objFila.Item("MX13_FH3")).AddMinutes(Tiempo_Marca) <= FechaHora Then
                                    Return False
                                End If
                            End If

                            Botonera(ColBtn)
                            ApagaTimerAccion()
                            asegurar_Marcacion = True

                        Else
                            asegurar_Marcacion = False
                        End If
                    Else
                        asegurar_Marcacion = False
                    End If
                Case Horarios_Marcacion.Marcacion_Entrada
                    ' Same pattern extended to three later columns. Each empty one among MX13_FH4,
                    ' MX13_FH3 and MX13_FH2 adds S, EC or SC respectively. If any filled one is
                    ' Tiempo_Marca minutes old or more, the function returns False before the
                    ' buttons are shown.
                    If CDate(objFila.Item("MX13_FH1")).AddMinutes(Tiempo_Marca) <= FechaHora Then

                        If IsDBNull(objFila.Item("MX13_FH4")) Or IsDBNull(objFila.Item("MX13_FH3")) Or IsDBNull(objFila.Item("MX13_FH2")) Then
                            switch_Paneles(Panel_Activo.Panel_Botones)
                            Dim ColBtn As New Collection
                            If IsDBNull(objFila.Item("MX13_FH4")) Then
                                ColBtn.Add("S") 'Botones que pide habilitar el funcionario sobre el horario
                            Else
                                'Evaluamos tiempo para permitir marcar una salida
                                If CDate(objFila.Item("MX13_FH4")).AddMinutes(Tiempo_Marca) <= FechaHora Then
                                    Return False
                                End If
                            End If
                            If IsDBNull(objFila.Item("MX13_FH3")) Then
                                ColBtn.Add("EC") 'Botones que pide habilitar el funcionario sobre el horario
                            Else
                                'Evaluamos tiempo para permitir marcar una entrada colacion
                                If CDate(objFila.Item("MX13_FH3")).AddMinutes(Tiempo_Marca) <= FechaHora Then
                                    Return False
                                End If
                            End If


                            If IsDBNull(objFila.Item("MX13_FH2")) Then
                                ColBtn.Add("SC")
                            Else
                                'Evaluamos
                                If CDate(objFila.Item("MX13_FH2")).AddMinutes(Tiempo_Marca) <= FechaHora Then
                                    Return False
                                End If
                            End If

                            Botonera(ColBtn)
                            ApagaTimerAccion()
                            asegurar_Marcacion = True
                        Else
                            asegurar_Marcacion = False
                        End If
                    Else
                        asegurar_Marcacion = False
                    End If
            End Select
        Else
            asegurar_Marcacion = False
        End If
    End Function

    ''' <summary>
    ''' Picks which bound, FechaMarcaInf or FechaMarcaSup, the time FechaMarca is closer to. A blank
    ''' string leaves its difference at 0, which makes that side look nearest. A tie goes to the
    ''' lower bound. A non-zero Min_Sensibilidad turns a winning side that is farther than that many
    ''' minutes into Marcacion_Nula.
    ''' </summary>
    Private Function marcacion_Cercana(ByVal FechaMarcaInf As String, ByVal FechaMarcaSup As String, ByVal FechaMarca As String, Optional ByVal Min_Sensibilidad As Long = 0) As Decision_Marca

        Dim FechaDiffInf As Long = 0
        Dim FechaDiffSup As Long = 0
        marcacion_Cercana = Decision_Marca.Marcacion_Nula
        If Not FechaMarcaInf.Trim = "" And Not FechaMarca.Trim = "" Then
            ' CDate parses the strings with the current culture's date format, so text the culture
            ' cannot parse throws.
            FechaDiffInf = DateDiff(DateInterval.Minute, CDate(FechaMarcaInf), CDate(FechaMarca))
        End If
        If Not FechaMarcaSup.Trim = "" And Not FechaMarca.Trim = "" Then
            FechaDiffSup = DateDiff(DateInterval.Minute, CDate(FechaMarca), CDate(FechaMarcaSup))
        End If

        ' Example: with Inf 08:00, Sup 17:00, mark 08:10 and sensitivity 30, Inf is 10 and Sup is
        ' 530 minutes away. 530 >= 10 selects the lower bound, and 10 <= 30 keeps
        ' Marcacion_Inferior. With sensitivity 5, the result would be Marcacion_Nula.
        If FechaDiffSup >= FechaDiffInf Then
            ' IIf returns Object, so CInt converts the chosen enum value back before it is
            ' assigned to the Decision_Marca result.
            marcacion_Cercana = CInt(IIf(Min_Sensibilidad = 0, Decision_Marca.Marcacion_Inferior, IIf(FechaDiffInf <= Min_Sensibilidad, Decision_Marca.Marcacion_Inferior, Decision_Marca.Marcacion_Nula)))

        Else
            marcacion_Cercana = CInt(IIf(Min_Sensibilidad = 0, Decision_Marca.Marcacion_Superior, IIf(FechaDiffSup <= Min_Sensibilidad, Decision_Marca.Marcacion_Superior, Decision_Marca.Marcacion_Nula)))
        End If
    End Function

End Class
