' Wraps a GrFingerX fingerprint ActiveX control so it can capture fingerprints, extract templates
' and log what happens. The host passes the control to the constructor and calls
' InicializaCaptura. After that, the control's plug events start capture on real sensors, and its
' image-acquired events fill the raw image, extract a template, grade its quality and optionally
' render bitmaps. Captured data lives in private fields shared by the handlers, and the
' HuellaDigital property reads it back after Lectura is raised. FinalizaCaptura stops capture and
' FinalizaLibreria finalizes the library.
Imports MxStdBiosign.Definiciones_Generales
Imports GrFingerXLib
Imports System.Runtime.InteropServices

Public Class Capturadora
#Region "DLL Externa"
    ''' <summary>
    ''' Supplies the device context that CopiarImagenes needs for rendering; passing 0 as the window
    ''' handle gives the context of the whole screen.
    ''' </summary>
    Private Declare Function GetDC Lib "user32" (ByVal hwnd As Integer) As Integer
    Private Declare Function ReleaseDC Lib "user32" (ByVal hwnd As Integer, ByVal hdc As Integer) As Integer
#End Region
#Region "Propiedades"
    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to the plug, finger and image events of
    ''' whichever control the constructor receives.
    ''' </summary>
    Private WithEvents GrFingerX As AxGrFingerXLib.AxGrFingerXCtrl
    ''' <summary>
    ''' Holds every message passed to WriteLog, each prefixed with the current time, in the order
    ''' written; this class never removes entries.
    ''' </summary>
    Public Log As New Collection
    Public SensorActivado As Boolean
    Public SensorNombre As String
    ''' <summary>
    ''' Set only when extraction returns 0, 1 or 2, so a failed extraction leaves the grade of the
    ''' previous capture in place.
    ''' </summary>
    Public CalidadImagen As String
    Public Iniciado As Boolean = False
    ''' <summary>
    ''' When True, each acquired image is also rendered into bitmaps; while False, the Imagen fields
    ''' of HuellaDigital stay Nothing after each capture.
    ''' </summary>
    Public CreaSetImagenes As Boolean = False

#End Region
#Region "Constructor"
    ''' <summary>
    ''' Every capture call and event handler in the class goes through the control stored here.
    ''' </summary>
    Sub New(ByRef AxGrFingerX As AxGrFingerXLib.AxGrFingerXCtrl)
        GrFingerX = AxGrFingerX

    End Sub
#End Region
#Region "Errores - Eventos"
    Public Sub WriteLog(ByVal message As String)
        ' Now is converted with the current culture's date format, so the prefix layout depends on
        ' the machine settings.
        message = Now & " " & message
        Log.Add(message)
        RaiseEvent ActividadLog(message)
    End Sub
    ''' <summary>
    ''' Maps negative GrFinger result codes to log messages, and codes -3 and -4 also show a message
    ''' box. Any other code, including all non-negative ones, is ignored without logging.
    ''' </summary>
    Public Sub WriteError(ByVal errorCode As Integer)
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

#Region "Eventos"
    Public Event DedoAbajo()
    Public Event Lectura()
    Public Event ActividadLog(ByVal Mensaje As String)
    Public Event DedoArriba()
    Public Event SensorActidado(ByVal Estado As Boolean)
#End Region

#End Region
#Region "Datos de Captura Biometrica"
    ''' <summary>
    ''' Each read builds a new HuellaDigital from the fields that the last AdquirirImagen and
    ''' CopiarImagenes set, so read it after Lectura to get the current capture.
    ''' </summary>
    Public ReadOnly Property HuellaDigital() As HuellaDigital
        Get
            Dim H As New HuellaDigital
            H.Imagen = ImagenAdquirida
            H.ImagenPlantilla = ImagenPlantillaAdquirida
            H.Template = template
            H.Resolucion = Resolucion
            Return H
        End Get
    End Property
#End Region
#Region "Privadas"
    Private raw As RawImage
    Private ImagenAdquirida As Image
    Private ImagenPlantillaAdquirida As Image
    Private Resolucion As Long
    Private template As New TTemplate()
    ''' <summary>
    ''' First draws the template over the raw image through BiometricDisplay, then renders the plain
    ''' raw image; the HPal variable is reused for both calls. Each bitmap, and Resolucion, is
    ''' updated only when the call leaves a non-Nothing picture.
    ''' </summary>
    Private Sub CopiarImagenes(ByVal context As Integer)
        Dim HPal As stdole.IPictureDisp = Nothing
        Dim hdc As Integer
        hdc = GetDC(0)
        GrFingerX.BiometricDisplay(template.tpt, raw.img, CInt(raw.width), CInt(raw.height), CInt(raw.res), hdc, HPal, context)
        If HPal IsNot Nothing Then
            ImagenPlantillaAdquirida = Image.FromHbitmap(New IntPtr(HPal.Handle), New IntPtr(HPal.hPal))
        End If

        GrFingerX.CapRawImageToHandle(raw.img, CInt(raw.width), CInt(raw.height), hdc, HPal)
        If HPal IsNot Nothing Then
            Resolucion = raw.res
            ImagenAdquirida = Image.FromHbitmap(New IntPtr(HPal.Handle), New IntPtr(HPal.hPal))
        End If
        ' Releases the screen context taken above; without this call each rendered capture would
        ' hold on to a device context.
        ReleaseDC(0, hdc)
    End Sub
    ''' <summary>
    ''' Returns Extract's result: 0 to 2 is the quality grade and a negative value is an error code.
    ''' The CRC is computed over the buffer either way, but a negative result resets Size to 0 so
    ''' the template counts as empty.
    ''' </summary>
    Private Function ExtraerPlantilla() As Integer
        Dim Calidad As Integer
        Dim CRC As New CRC32
        ' Size starts as the full buffer length and is passed to Extract together with the buffer.
        template.Size = template.tpt.Length
        Calidad = GrFingerX.Extract(raw.img, CInt(raw.width), CInt(raw.height), CInt(raw.res), template.tpt, template.Size, GRConstants.GR_DEFAULT_CONTEXT)
        template.CRC32 = CRC.GetCRC32(template.tpt)
        CRC = Nothing
        If Calidad < 0 Then
            template.Size = 0
        End If
        Return Calidad
    End Function
#End Region
#Region "PublicasCaptura"
    ''' <summary>
    ''' The license text stays empty when the returned type matches none of FULL, LIGHT or FREE.
    ''' </summary>
    Public Sub MessageVersion()
        Dim major As Integer = 0
        Dim minor As Integer = 0
        Dim version As GRConstants
        Dim licence As String = ""
        version = GrFingerX.GetGrFingerVersion(major, minor)
        If version = GRConstants.GRFINGER_FULL Then licence = "FULL"
        If version = GRConstants.GRFINGER_LIGHT Then licence = "LIGHT"
        If version = GRConstants.GRFINGER_FREE Then licence = "FREE"
        MessageBox.Show("The GrFinger DLL version is " & major & "." & minor _
               & "." & vbCrLf & "The license type is '" & licence & "'.", "GrFinger Version")
    End Sub
    ''' <summary>
    ''' Clears the template and raw image, then sets Iniciado only when CapInitialize returns 0 or
    ''' more. The raw code is returned so the caller can pass a negative one to WriteError.
    ''' </summary>
    Public Function InicializaCaptura() As Integer
        ' Repeated calls after a successful start do nothing and return 0 until FinalizaCaptura
        ' clears Iniciado.
        If Not Iniciado Then
            template.Size = 0
            raw.img = Nothing
            raw.width = 0
            raw.height = 0
            Dim ret As Integer
            ret = GrFingerX.CapInitialize()
            Iniciado = ret >= 0
            If Iniciado Then WriteLog("Se ha inicializado la Captura Correctamente")

            Return ret
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Iniciado is cleared before CapFinalize so that a later InicializaCaptura initializes again;
    ''' the call does nothing if capture was never started.
    ''' </summary>
    Public Sub FinalizaCaptura()
        If Iniciado Then
            Iniciado = False
            GrFingerX.CapFinalize()
        End If
    End Sub
    ''' <summary>
    ''' Runs regardless of Iniciado, so any FinalizaCaptura call is expected to come before it.
    ''' </summary>
    Public Sub FinalizaLibreria()
        GrFingerX.Finalize()
    End Sub

#End Region
#Region "EventosCaptura"
    ''' <summary>
    ''' If reading e.idSensor throws, the name falls back to "FILE". A sensor named FILE, in any
    ''' letter case, is reported inactive and does not start capture. Any other sensor starts
    ''' capture and raises SensorActidado(True).
    ''' </summary>
    Private Sub SensorPlug(ByVal sender As System.Object, ByVal e As AxGrFingerXLib._IGrFingerXCtrlEvents_SensorPlugEvent) Handles GrFingerX.SensorPlug
        Try
            template.Size = 0
            raw.img = Nothing
            raw.width = 0
            raw.height = 0
            SensorNombre = e.idSensor
        Catch ex As Exception
            SensorNombre = "FILE"

        End Try
        If UCase(SensorNombre) <> "FILE" Then

            SensorActivado = True
            WriteLog("Sensor Activado: " & e.idSensor)
            GrFingerX.CapStartCapture(e.idSensor)
            RaiseEvent SensorActidado(True)
        Else
            RaiseEvent SensorActidado(False)
            SensorActivado = False

        End If
    End Sub
    ''' <summary>
    ''' Subscribers are told the sensor is inactive before CapStopCapture is called for it.
    ''' </summary>
    Private Sub SensorUnPlug(ByVal sender As System.Object, ByVal e As AxGrFingerXLib._IGrFingerXCtrlEvents_SensorUnplugEvent) Handles GrFingerX.SensorUnplug
        WriteLog("Sensor Desactivado: " & e.idSensor)
        SensorNombre = e.idSensor
        SensorActivado = False
        RaiseEvent SensorActidado(False)
        GrFingerX.CapStopCapture(e.idSensor)
    End Sub
    ''' <summary>
    ''' Worked example: if Extract returns 2, CalidadImagen becomes "ALTA". If it returns -108, the
    ''' grade keeps its old value, Lectura still fires with a template whose Size is 0, and only
    ''' then does WriteError log the extraction failure.
    ''' </summary>
    Private Sub AdquirirImagen(ByVal sender As System.Object, ByVal e As AxGrFingerXLib._IGrFingerXCtrlEvents_ImageAcquiredEvent) Handles GrFingerX.ImageAcquired
        raw.height = e.height
        raw.width = e.width
        raw.res = e.res
        raw.img = e.rawImage
        WriteLog("Imagen adquirida en el sensor: " & e.idSensor)
        ' A fresh template and no images keep data from the previous capture from being reused.
        template = New TTemplate
        ImagenAdquirida = Nothing
        ImagenPlantillaAdquirida = Nothing

        Dim errorCode As Integer = ExtraerPlantilla()
        If errorCode = 0 Then
            CalidadImagen = "BAJA"
            WriteLog("Plantilla extraido en Baja Calidad.")
        ElseIf errorCode = 1 Then
            CalidadImagen = "MEDIA"
            WriteLog("Plantilla extraido en Media Calidad.")
        ElseIf errorCode = 2 Then
            CalidadImagen = "ALTA"
            WriteLog("Plantilla extraido en Alta Calidad.")
        End If
        ' Rendering happens before Lectura, so handlers that read HuellaDigital see this capture's
        ' bitmaps.
        If CreaSetImagenes Then CopiarImagenes(-1)
        RaiseEvent Lectura()
        If errorCode < 0 Then WriteError(errorCode)
    End Sub
    ''' <summary>
    ''' The finger handlers only log and forward the control's events; they do not touch the capture
    ''' state.
    ''' </summary>
    Private Sub FingerDown(ByVal sender As System.Object, ByVal e As AxGrFingerXLib._IGrFingerXCtrlEvents_FingerDownEvent) Handles GrFingerX.FingerDown
        WriteLog("Dedo abajo del sensor")
        RaiseEvent DedoAbajo()
    End Sub
    Private Sub FingerUp(ByVal sender As System.Object, ByVal e As AxGrFingerXLib._IGrFingerXCtrlEvents_FingerUpEvent) Handles GrFingerX.FingerUp
        WriteLog("Dedo arriba del sensor")
        RaiseEvent DedoArriba()
    End Sub

#End Region
End Class
