' Wraps a GrFingerX fingerprint control to compare templates and to search a keyed collection of
' stored templates for a match, logging each step with a timestamp and raising an event per log
' line. Identification uses the control's default context in two steps: a prepare call loads the
' searched template, then identify calls compare candidates against it, so the prepare must come
' first. IdentificaHuella does both steps over Plantillas itself, while TemplateBuscado and
' IdentificaTemplates split them so a caller can prepare once and test candidates one at a time.
' Negative codes from the control are passed back to callers or turned into log text by
' WriteError.
Imports MxStdBioSign
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Resources
Imports System.Drawing


Public Class Reconocimiento

#Region " Declaraciones "

    Public Event ActividadLog(ByVal Mensaje As String)


    ''' <summary>
    ''' Control handed in through the constructor; every matching call in this class goes through
    ''' it.
    ''' </summary>
    Private WithEvents GrFingerX As AxGrFingerXLib.AxGrFingerXCtrl
    Public Const ERR_INVALID_TEMPLATE As Integer = -997 'Comparing templates not assigned..
    ''' <summary>
    ''' Stored templates keyed by an identifier; IdentificaHuella expects TTemplate values and
    ''' reports the key of the first one that matches.
    ''' </summary>
    Public Plantillas As New SortedList
    ''' <summary>
    ''' Every log line is appended here in order, and nothing in this class removes entries.
    ''' </summary>
    Public Log As Collection = New Collection

#End Region

#Region " Manejo de Eventos "

    Public Sub New(ByRef AxGrFingerX As AxGrFingerXLib.AxGrFingerXCtrl)
        GrFingerX = AxGrFingerX

    End Sub

    ''' <summary>
    ''' Prefixes the current date and time, stores the line, then raises ActividadLog with the same
    ''' text.
    ''' </summary>
    Sub WriteLog(ByVal message As String)
        message = Now() & " " & message

        Log.Add(message)
        RaiseEvent ActividadLog(message)
    End Sub

    ''' <summary>
    ''' Turns a negative code from the control into a log line; license errors -3 and -4 also show a
    ''' message box, and codes not listed are ignored.
    ''' </summary>
    Sub WriteError(ByVal errorCode As Integer)
        Select Case errorCode
            Case -1
                WriteLog("No se puede iniciar el componente de reconocimiento. (Error:" & errorCode & ")")
            Case -2
                WriteLog("La libreria de reconocimiento no pudo ser inicializada. (Error:" & errorCode & ")")
            Case -3
                WriteLog("Licencia de Libreria no encontrada. (Error:" & errorCode & ")")
                MessageBox.Show("Licencia no encontrada.")
            Case -4
                WriteLog("Licencia no valida. (Error:" & errorCode & ")")
                MessageBox.Show("Licencia no valida.")
            Case -5
                WriteLog("El parametro tiene un Valor NULO (Error:" & errorCode & ")")
            Case -6
                WriteLog("No se pudo crear el objeto GDI (Error:" & errorCode & ")")
            Case -7
                WriteLog("Falla al crear el contexto. No se pudo alojar en memoria (Error:" & errorCode & ")")
            Case -8
                WriteLog("One or more parameters are out of bound. (Error:" & errorCode & ")")
            Case -107
                WriteLog("This function cannot be called at this time. (Error:" & errorCode & ")")
            Case -108
                WriteLog("Template Extraction failed. (Error:" & errorCode & ")")
            Case -109
                WriteLog("Image is too larger or too short.  (Error:" & errorCode & ")")
            Case -110
                WriteLog("Image have too low or too high resolution. (Error:" & errorCode & ")")
            Case -111
                WriteLog("The Context could not be created. (Error:" & errorCode & ")")
            Case -112
                WriteLog("The Context does not exist. (Error:" & errorCode & ")")

            Case -201
                WriteLog("Error while connection to sensor. (Error:" & errorCode & ")")
            Case -202
                WriteLog("Error while capturing from sensor. (Error:" & errorCode & ")")
            Case -203
                WriteLog("Error while stop capturing from sensor. (Error:" & errorCode & ")")
            Case -204
                WriteLog("The idSensor is invalid. (Error:" & errorCode & ")")
            Case -205
                WriteLog("The sensor is not capturing. (Error:" & errorCode & ")")
            Case -206
                WriteLog("The File have a unknown extension. (Error:" & errorCode & ")")
            Case -207
                WriteLog("The filename is invalid. (Error:" & errorCode & ")")
            Case -208
                WriteLog("The file type is invalid. (Error:" & errorCode & ")")
            Case -209
                WriteLog("The sensor raise an error. (Error:" & errorCode & ")")

        End Select
    End Sub

#End Region

#Region " Metodos Publicos "

    ''' <summary>
    ''' Returns GR_MATCH with KeyIDFound and score set, a negative control error,
    ''' ERR_INVALID_TEMPLATE for a searched template with no size, or 0 when nothing matches or the
    ''' collection is empty.
    ''' </summary>
    Public Function IdentificaHuella(ByRef tptBuscado As TTemplate, ByRef score As Integer, ByRef KeyIDFound As Object) As Long
        Dim i As Long
        Dim retval As Long
        Dim tpt As TTemplate

        'Hay elementos para buscar?
        If Plantillas.Count > 0 Then

            'es valido el template a buscar?
            If TemplateIsValid(tptBuscado) = False Then
                Return ERR_INVALID_TEMPLATE
            End If

            ' Loads the searched template into the default context; the Identify calls below
            ' compare each candidate against it.
            retval = GrFingerX.IdentifyPrepare(tptBuscado.tpt, GrFingerXLib.GRConstants.GR_DEFAULT_CONTEXT)
            If retval < 0 Then Return retval

            For i = 0 To (Plantillas.Count - 1)

                tpt = Nothing

                ' A value that is not a TTemplate fails the cast and leaves tpt as Nothing, so no
                ' Identify call is made for it.
                Try
                    tpt = DirectCast(Plantillas.GetByIndex(i), TTemplate)
                Catch ex As Exception

                End Try

                If Not (tpt Is Nothing) Then
                    retval = GrFingerX.Identify(tpt.tpt, score, GrFingerXLib.GRConstants.GR_DEFAULT_CONTEXT)
                End If

                ' Stops at the first match in index order, which for a SortedList follows the
                ' sorted keys, or at the first error.
                If retval = GrFingerXLib.GRConstants.GR_MATCH Then
                    KeyIDFound = Plantillas.GetKey(i)
                    WriteLog("Se identifico con Plantilla: " & Plantillas.GetKey(i))
                    Return retval
                ElseIf retval < 0 Then
                    Return retval
                End If

            Next

            Return 0

            'no hay huellas con que identificar
        Else
            WriteLog("No hay elementos en la coleccion de plantillas con quien comparar.")
            Return 0
        End If

    End Function

    ''' <summary>
    ''' One-to-one comparison that needs no prepare step; returns the control's Verify result with
    ''' score set, or ERR_INVALID_TEMPLATE if either template's Size is not positive.
    ''' </summary>
    Public Function ComparaTemplates(ByVal Template1 As TTemplate, ByVal Template2 As TTemplate, ByRef score As Integer) As Integer
        Dim retval As Integer

        If TemplateIsValid(Template1) = False Or TemplateIsValid(Template2) = False Then
            Return ERR_INVALID_TEMPLATE
        End If

        retval = GrFingerX.Verify(Template1.tpt, Template2.tpt, score, GrFingerXLib.GRConstants.GR_DEFAULT_CONTEXT)

        Return retval

    End Function

    Public Sub TemplateBuscado(ByRef Template1 As TTemplate, ByVal Tolerancia As Long)
        'Setear parametros
        If TemplateIsValid(Template1) = False Then Exit Sub
        ' Applies Tolerancia to the identification parameters, then prepares the template so later
        ' IdentificaTemplates calls compare against it; the return codes of both calls are
        ' discarded, and an invalid template leaves the previous setup in place.
        GrFingerX.SetIdentifyParameters(Tolerancia, 180, GrFingerXLib.GRConstants.GR_DEFAULT_CONTEXT)
        GrFingerX.IdentifyPrepare(Template1.tpt, GrFingerXLib.GRConstants.GR_DEFAULT_CONTEXT)

    End Sub

    ''' <summary>
    ''' Relies on TemplateBuscado having prepared the default context; returns True only for
    ''' GR_MATCH, and False for any other result, including errors.
    ''' </summary>
    Public Function IdentificaTemplates(ByVal Template2 As TTemplate, ByRef score As Integer) As Boolean
        Dim retval As Integer
        Dim encontro As Boolean

        ' Exit Function returns the Boolean default, so an invalid template yields False.
        If TemplateIsValid(Template2) = False Then
            Exit Function
        End If

        retval = GrFingerX.Identify(Template2.tpt, score, GrFingerXLib.GRConstants.GR_DEFAULT_CONTEXT)
        If retval = GrFingerXLib.GRConstants.GR_MATCH Then
            encontro = True
        Else
            encontro = False
        End If

        Return encontro

    End Function

#End Region


#Region " Otros Metodos "
    ''' <summary>
    ''' A template counts as valid only when its Size is positive; the byte contents are not
    ''' checked.
    ''' </summary>
    Private Function TemplateIsValid(ByRef template As TTemplate) As Boolean
        Return template.Size > 0
    End Function

#End Region

End Class
