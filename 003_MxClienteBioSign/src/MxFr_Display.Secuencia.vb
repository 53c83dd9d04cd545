' Decides, for a worker's attendance row with four clock times MX13_FH1 to MX13_FH4 (entry, lunch
' out, lunch in, exit), whether a new mark can be stored as it is or whether the operator must
' choose the mark by hand. The checks read which of the row's times are DBNull and how many
' minutes separate them. When a choice is needed, proceso_decisionSecuencia or asegurar_Marcacion
' builds a collection of button codes, passes it to Botonera to show the button panel, and stops
' the action timer through ApagaTimerAccion. ultima_Marcacion and marcacion_Cercana support the
' decision by naming the latest filled time and by picking the nearer of two reference times.
Imports System
Imports System.ServiceProcess
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.SqlClient
Imports System.XML
Imports System.Math
Imports MxSincronizacion.Wsc_Sincroniza
Imports MxClienteBioSign.MxLib_Utilidades
Imports MxStdBioSign.MxWsc_Empresa_Turnos
Imports MxStdBioSign.MxWsc_Contratos
Imports Microsoft.Win32
Imports ADODB
Imports PrilaVia
Imports MxStdBioSign.MxWsc_Empresa_Horarios
Imports MxStdBioSign.MxWsc_Empresa_Horarios_Marcaciones
Imports MxStdBioSign.MxWsc_Trabajadores
Imports MxStdBioSign.MxWsc_Informes_Marcaciones

Partial Public Class MxFr_Display
    Inherits MxFr_Display3
#Region " Windows Form Designer generated code "

#End Region

#Region "Variables Globales"

#End Region

#Region "Procedimientos"

    ''' <summary>
    ''' Shows the button panel, disables all four mark buttons, then enables only those whose code
    ''' (E, SC, EC, S) is in colBotones. Unknown codes are ignored, and an empty collection leaves
    ''' every button disabled. It has no return type and returns Nothing.
    ''' </summary>
    Private Function Botonera(ByVal colBotones As Collection)
        Dim strNombreBoton As String
        switch_Paneles(Panel_Activo.Panel_Botones)
        btnEntrada.Enabled = False
        BtnSalColacion.Enabled = False
        BtnEntColacion.Enabled = False
        BtnSalida.Enabled = False
        For Each strNombreBoton In colBotones
            Select Case strNombreBoton
                Case "E" : btnEntrada.Enabled = True
                Case "SC" : BtnSalColacion.Enabled = True
                Case "EC" : BtnEntColacion.Enabled = True
                Case "S" : BtnSalida.Enabled = True
            End Select
        Next
    End Function

    ''' <summary>
    ''' Returns False when the new mark is within Lapso minutes of the preceding slot's time (FH3
    ''' for FH4, FH2 for FH3, FH1 for FH2), meaning it comes too soon after it. It returns True
    ''' otherwise, including when that slot is null, for MX13_FH1, and for any other name. Example:
    ''' FH2 is 13:00 and Lapso is 5. A FH3 mark at 13:04 gives 13:05 &gt;= 13:04, so the result is
    ''' False. At exactly 13:05 it is still False, and at 13:06 it is True.
    ''' </summary>
    Private Function esta_dentro_marcacion(ByRef objFila As DataRow, ByVal MarcaActual As String, ByVal FechaHoraMarca As Date, ByVal Lapso As Long) As Boolean
        Dim blnContinuaMarcacion As Boolean = True
        Dim Fecha_Referencia As Date

        Select Case UCase(MarcaActual)
            Case "MX13_FH4"
                If IsDBNull(objFila("MX13_FH3")) = False Then
                    Fecha_Referencia = objFila("MX13_FH3")
                    If Fecha_Referencia.AddMinutes(Lapso) >= FechaHoraMarca Then blnContinuaMarcacion = False
                End If
            Case "MX13_FH3"
                If IsDBNull(objFila("MX13_FH2")) = False Then
                    Fecha_Referencia = objFila("MX13_FH2")
                    If Fecha_Referencia.AddMinutes(Lapso) >= FechaHoraMarca Then blnContinuaMarcacion = False
                End If
            Case "MX13_FH2"
                If IsDBNull(objFila("MX13_FH1")) = False Then
                    Fecha_Referencia = objFila("MX13_FH1")
                    If Fecha_Referencia.AddMinutes(Lapso) >= FechaHoraMarca Then blnContinuaMarcacion = False
                End If
        End Select
        Return blnContinuaMarcacion

    End Function

    ''' <summary>
    ''' Returns True when verifica_secuenciaMarca rejects the mark; in that case it also offers
    ''' alternative buttons and stops the action timer so the operator must pick one. When the
    ''' sequence is correct it returns False and changes nothing on screen.
    ''' </summary>
    Private Function proceso_decisionSecuencia(ByRef objFila As DataRow, ByVal MarcaActual As String) As Boolean
        Dim blnMarcacionInvalida As Boolean = False

        If verifica_secuenciaMarca(objFila, MarcaActual) = False Then
            Dim Qbotones As New Collection
            switch_Paneles(Panel_Activo.Panel_Botones)
            ' Null fh2_turno and fh3_turno mark a shift with no lunch break, so only exit and
            ' entry are offered.
            If IsDBNull(objFila("mx13_fh2_turno")) = True And IsDBNull(objFila("mx13_fh3_turno")) = True Then
                ' In the no-lunch case verifica_secuenciaMarca can reject only MX13_FH4, so that
                ' is the only case that fills the collection.
                Select Case UCase(MarcaActual)
                    Case "MX13_FH4"
                        Qbotones.Add("S")
                        Qbotones.Add("E")
                End Select
            Else
                Select Case UCase(MarcaActual)
                    Case "MX13_FH4"
                        Qbotones.Add("S")
                        Qbotones.Add("EC")
                        ' Both statements after Then belong to the single-line If, so E is added
                        ' only when fh2 and fh1 are both null. With fh2 set, only S and EC are
                        ' offered.
                        If IsDBNull(objFila("mx13_fh2")) = True Then Qbotones.Add("SC") : If IsDBNull(objFila("mx13_fh1")) = True Then Qbotones.Add("E")
                    Case "MX13_FH3"
                        Qbotones.Add("S")
                        Qbotones.Add("EC")
                        Qbotones.Add("SC")
                        If IsDBNull(objFila("mx13_fh1")) = True Then Qbotones.Add("E")
                    Case "MX13_FH2"
                        Qbotones.Add("S")
                        Qbotones.Add("EC")
                        Qbotones.Add("SC")
                        Qbotones.Add("E")
                    Case "MX13_FH1"
                End Select
            End If
            Call Botonera(Qbotones)
            ApagaTimerAccion()
            blnMarcacionInvalida = True
        End If
        Return blnMarcacionInvalida

    End Function

    ''' <summary>
    ''' In a shift with a lunch break, each mark needs the slot before it to be filled. In a shift
    ''' without one, an exit needs only an entry. MX13_FH1 and any other name are always accepted.
    ''' Example: fh1 is 08:00 and fh2 is null, so a mx13_fh3 mark gives False.
    ''' </summary>
    Private Function verifica_secuenciaMarca(ByRef objFila As DataRow, ByVal MarcaActual As String) As Boolean
        Dim blnEsSecuenciaCorrecta As Boolean = True

        If IsDBNull(objFila("mx13_fh2_turno")) = True And IsDBNull(objFila("mx13_fh3_turno")) = True Then
            Select Case LCase(MarcaActual)
                Case "mx13_fh4" : If IsDBNull(objFila("mx13_fh1")) = True Then blnEsSecuenciaCorrecta = False
            End Select
        Else
            Select Case LCase(MarcaActual)
                Case "mx13_fh4" : If IsDBNull(objFila("mx13_fh3")) = True Then blnEsSecuenciaCorrecta = False
                Case "mx13_fh3" : If IsDBNull(objFila("mx13_fh2")) = True Then blnEsSecuenciaCorrecta = False
                Case "mx13_fh2" : If IsDBNull(objFila("mx13_fh1")) = True Then blnEsSecuenciaCorrecta = False
            End Select
        End If

        Return blnEsSecuenciaCorrecta

    End Function

    ''' <summary>
    ''' Reads only the first row and tests from FH4 down, so the highest filled slot wins even when
    ''' earlier ones are null. It returns the lowercase column name, or "" for an empty table or a
    ''' row with no times. Example: FH1 and FH2 are set and FH3 is null, so the result is
    ''' "mx13_fh2".
    ''' </summary>
    Private Function ultima_Marcacion(ByRef objData As DataTable) As String
        Dim sUltimaMarcacion As String = ""
        If objData.Rows.Count > 0 Then
            If IsDBNull(objData.Rows(0).Item("mx13_fh4")) = False Then
                sUltimaMarcacion = "mx13_fh4"
            Else
                If IsDBNull(objData.Rows(0).Item("mx13_fh3")) = False Then
                    sUltimaMarcacion = "mx13_fh3"
                Else
                    If IsDBNull(objData.Rows(0).Item("mx13_fh2")) = False Then
                        sUltimaMarcacion = "mx13_fh2"
                    Else
                        If IsDBNull(objData.Rows(0).Item("mx13_fh1")) = False Then sUltimaMarcacion = "mx13_fh1"
                    End If
                End If
            End If
        End If
        Return sUltimaMarcacion

    End Function

    ''' <summary>
    ''' Handles a mark whose slot already holds a time. If at least Tiempo_Marca minutes have passed
    ''' since that time, it offers buttons for the later slots that are still empty and returns
    ''' True. It returns False when the slot is empty, for Marcacion_Nula or Marcacion_Salida, when
    ''' the repeat comes too soon, or when no later slot is offered.
    ''' </summary>
    Private Function asegurar_Marcacion(ByRef objFila As DataRow, ByVal FechaHora As Date, Optional ByVal Tiempo_Marca As Long = 0, Optional ByVal Marca_Actual As Horarios_Marcacion = Horarios_Marcacion.Marcacion_Nula) As Boolean
        Dim dentro_lapso As Boolean = True
        Dim Qbotones As Collection
        Dim retorno As Boolean = False
        Select Case Marca_Actual
            ' dentro_lapso turns False only when this mark's slot is filled, and the CDate calls
            ' below run only in that case, so they never read DBNull.
            Case Horarios_Marcacion.Marcacion_Salida : If IsDBNull(objFila("MX13_FH4")) = False Then dentro_lapso = False
            Case Horarios_Marcacion.Marcacion_Entrada_Colacion : If IsDBNull(objFila("MX13_FH3")) = False Then dentro_lapso = False
            Case Horarios_Marcacion.Marcacion_Salida_Colacion : If IsDBNull(objFila("MX13_FH2")) = False Then dentro_lapso = False
            Case Horarios_Marcacion.Marcacion_Entrada : If IsDBNull(objFila("MX13_FH1")) = False Then dentro_lapso = False
        End Select
        If dentro_lapso = False Then
            Select Case Marca_Actual
                Case Horarios_Marcacion.Marcacion_Salida : retorno = False
                Case Horarios_Marcacion.Marcacion_Entrada_Colacion
                    ' Example: FH3 is 13:30, Tiempo_Marca is 10 and FechaHora is 13:45. Since
                    ' 13:40 <= 13:45 and FH4 is empty, only S is offered.
                    If CDate(objFila("MX13_FH3")).AddMinutes(Tiempo_Marca) <= FechaHora Then
                        If IsDBNull(objFila("MX13_FH4")) = True Then
                            switch_Paneles(Panel_Activo.Panel_Botones)
                            Qbotones = New Collection
                            If IsDBNull(objFila("MX13_FH4")) = True Then Qbotones.Add("S")
                            Call Botonera(Qbotones)
                            ApagaTimerAccion()
                            retorno = True
                        Else
                            retorno = False
                        End If
                    Else
                        retorno = False
                    End If
                Case Horarios_Marcacion.Marcacion_Salida_Colacion
                    If CDate(objFila("MX13_FH2")).AddMinutes(Tiempo_Marca) <= FechaHora Then
                        ' Buttons are offered only while at least one later slot is still empty.
                        If IsDBNull(objFila("MX13_FH4")) = True Or IsDBNull(objFila("MX13_FH3")) = True Then
                            switch_Paneles(Panel_Activo.Panel_Botones)
                            Qbotones = New Collection
                            If IsDBNull(objFila("MX13_FH4")) = True Then
                                Qbotones.Add("S")
                            Else
                                ' If a later slot is filled and is itself at least Tiempo_Marca
                                ' old, the method jumps to salida_ok with False and never calls
                                ' Botonera, although switch_Paneles has already run. If that time
                                ' is more recent, it is simply not offered and the checks
                                ' continue.
                                If CDate(objFila("MX13_FH4")).AddMinutes(Tiempo_Marca) <= FechaHora Then
                                    retorno = False : GoTo salida_ok
                                End If
                            End If

                            If IsDBNull(objFila("MX13_FH3")) = True Then
                                Qbotones.Add("EC")
                            Else
                                If CDate(objFila("MX13_FH3")).AddMinutes(Tiempo_Marca) <= FechaHora Then
                                    retorno = False : GoTo salida_ok
                                End If
                            End If

                            Call Botonera(Qbotones)
                            ApagaTimerAccion()
                            retorno = True
                        Else
                            retorno = False
                        End If
                    Else
                        retorno = False
                    End If
                Case Horarios_Marcacion.Marcacion_Entrada
                    ' Example: Tiempo_Marca is 10, FH1 is 08:00, the other slots are null and
                    ' FechaHora is 08:30. S, EC and SC are offered and the result is True. At
                    ' 08:05 the test 08:10 <= 08:05 fails, so the result is False.
                    If CDate(objFila("MX13_FH1")).AddMinutes(Tiempo_Marca) <= FechaHora Then
                        If IsDBNull(objFila("MX13_FH4")) = True Or IsDBNull(objFila("MX13_FH3")) = True Or IsDBNull(objFila("MX13_FH2")) = True Then
                            switch_Paneles(Panel_Activo.Panel_Botones)
                            Qbotones = New Collection
                            If IsDBNull(objFila("MX13_FH4")) = True Then
                                Qbotones.Add("S")
                            Else
                                If CDate(objFila("MX13_FH4")).AddMinutes(Tiempo_Marca) <= FechaHora Then
                                    retorno = False : GoTo salida_ok
                                End If
                            End If

                            If IsDBNull(objFila("MX13_FH3")) = True Then
                                Qbotones.Add("EC")
                            Else
                                If CDate(objFila("MX13_FH3")).AddMinutes(Tiempo_Marca) <= FechaHora Then
                                    retorno = False : GoTo salida_ok
                                End If
                            End If

                            If IsDBNull(objFila("MX13_FH2")) = True Then
                                Qbotones.Add("SC")
                            Else
                                If CDate(objFila("MX13_FH2")).AddMinutes(Tiempo_Marca) <= FechaHora Then
                                    retorno = False : GoTo salida_ok
                                End If
                            End If

                            Call Botonera(Qbotones)
                            ApagaTimerAccion()
                            retorno = True
                        Else
                            retorno = False
                        End If
                    Else
                        retorno = False
                    End If
            End Select
        Else
            retorno = False
        End If
' Every GoTo lands here so that retorno is returned without showing buttons.
salida_ok:
        Return retorno
    End Function

    ''' <summary>
    ''' Picks which of two reference times, given as strings and parsed with CDate, the mark is
    ''' closer to. The lower difference counts minutes from FechaMarcaInf to FechaMarca, and the
    ''' upper counts minutes from FechaMarca to FechaMarcaSup. A tie goes to Marcacion_Inferior. A
    ''' Min_Sensibilidad of 0 sets no limit; otherwise the chosen side must be within that many
    ''' minutes or the result is Marcacion_Nula. Example: 08:00, 13:00 and a mark at 08:20 give 20
    ''' against 280, so the result is Inferior. With sensitivity 15, 20 exceeds 15, so the result is
    ''' Nula.
    ''' </summary>
    Private Function marcacion_Cercana(ByVal FechaMarcaInf As String, ByVal FechaMarcaSup As String, ByVal FechaMarca As String, Optional ByVal Min_Sensibilidad As Long = 0) As Decision_Marca
        Dim diferencia_Con_Inf As Long = 0
        Dim diferencia_Con_sup As Long = 0

        marcacion_Cercana = Decision_Marca.Marcacion_Nula
        ' A blank reference or mark string skips the subtraction and leaves that difference at 0.
        If FechaMarcaInf.Trim <> "" And FechaMarca.Trim <> "" Then
            diferencia_Con_Inf = DateDiff(DateInterval.Minute, CDate(FechaMarcaInf), CDate(FechaMarca))
        End If
        If FechaMarcaSup.Trim <> "" And FechaMarca.Trim <> "" Then
            diferencia_Con_sup = DateDiff(DateInterval.Minute, CDate(FechaMarca), CDate(FechaMarcaSup))
        End If
        If diferencia_Con_sup >= diferencia_Con_Inf Then
            marcacion_Cercana = IIf(Min_Sensibilidad = 0, Decision_Marca.Marcacion_Inferior, IIf(diferencia_Con_Inf <= Min_Sensibilidad, Decision_Marca.Marcacion_Inferior, Decision_Marca.Marcacion_Nula))
        Else
            marcacion_Cercana = IIf(Min_Sensibilidad = 0, Decision_Marca.Marcacion_Superior, IIf(diferencia_Con_sup <= Min_Sensibilidad, Decision_Marca.Marcacion_Superior, Decision_Marca.Marcacion_Nula))
        End If
    End Function

#End Region

End Class
