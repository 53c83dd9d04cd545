' Stand-in for the GrFinger ActiveX fingerprint SDK (a reader device and its driver). The reader
' is a folder: an image file dropped into it is a finger on the sensor. The templates and scores
' are computed from the images themselves, so two images of the same finger match and images of
' different fingers do not.
Namespace AxGrFingerXLib

    Public Class _IGrFingerXCtrlEvents_SensorPlugEvent
        Public idSensor As String
        Public Sub New(ByVal idSensor As String)
            Me.idSensor = idSensor
        End Sub
    End Class

    Public Class _IGrFingerXCtrlEvents_SensorUnplugEvent
        Public idSensor As String
        Public Sub New(ByVal idSensor As String)
            Me.idSensor = idSensor
        End Sub
    End Class

    Public Class _IGrFingerXCtrlEvents_FingerDownEvent
        Public idSensor As String
        Public Sub New(ByVal idSensor As String)
            Me.idSensor = idSensor
        End Sub
    End Class

    Public Class _IGrFingerXCtrlEvents_FingerUpEvent
        Public idSensor As String
        Public Sub New(ByVal idSensor As String)
            Me.idSensor = idSensor
        End Sub
    End Class

    Public Class _IGrFingerXCtrlEvents_ImageAcquiredEvent
        Public idSensor As String
        Public width As Integer
        Public height As Integer
        Public rawImage As Object
        Public res As Integer
        Public Sub New(ByVal idSensor As String, ByVal width As Integer, ByVal height As Integer, ByVal rawImage As Object, ByVal res As Integer)
            Me.idSensor = idSensor
            Me.width = width
            Me.height = height
            Me.rawImage = rawImage
            Me.res = res
        End Sub
    End Class

    Public Class AxGrFingerXCtrl
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        ''' <summary>
        ''' The reader's folder: $GRFINGER_LECTOR, or "Lector" beside the program.
        ''' </summary>
        Public Shared Property CarpetaLector As String = If(Environment.GetEnvironmentVariable("GRFINGER_LECTOR"), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Lector"))

        Private Const Lado As Integer = 16
        Private Const Cabecera As Integer = &H31545247 ' "GRT1"
        Private Shared ReadOnly Extensiones As String() = {".png", ".bmp", ".jpg", ".jpeg", ".gif", ".tif", ".tiff"}

        Public Event SensorPlug(ByVal sender As Object, ByVal e As _IGrFingerXCtrlEvents_SensorPlugEvent)
        Public Event SensorUnplug(ByVal sender As Object, ByVal e As _IGrFingerXCtrlEvents_SensorUnplugEvent)
        Public Event FingerDown(ByVal sender As Object, ByVal e As _IGrFingerXCtrlEvents_FingerDownEvent)
        Public Event FingerUp(ByVal sender As Object, ByVal e As _IGrFingerXCtrlEvents_FingerUpEvent)
        Public Event ImageAcquired(ByVal sender As Object, ByVal e As _IGrFingerXCtrlEvents_ImageAcquiredEvent)

        Public Property OcxState As AxHost.State

        Private WithEvents Sondeo As New Timer With {.Interval = 200}
        Private Conectado As Boolean
        Private Capturando As Boolean
        Private UmbralIdentificacion As Integer = 45
        Private UmbralVerificacion As Integer = 45
        Private Buscada As Double()

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        Private ReadOnly Property IdSensor As String
            Get
                Return Path.GetFileName(CarpetaLector.TrimEnd(Path.DirectorySeparatorChar))
            End Get
        End Property

        ''' <summary>
        ''' Starts the reader: its sensor is plugged (SensorPlug) on the UI thread right after.
        ''' </summary>
        Public Function CapInitialize() As Integer
            Directory.CreateDirectory(CarpetaLector)
            Conectado = False
            Sondeo.Start()
            Return 0
        End Function

        Public Function CapFinalize() As Integer
            Sondeo.Stop()
            Capturando = False
            Conectado = False
            Return 0
        End Function

        Public Shadows Function Finalize() As Integer
            Return CapFinalize()
        End Function

        ''' <summary>
        ''' The idSensor argument is ignored and one flag covers the stub's only sensor, whereas the
        ''' GrFinger control starts capture on the sensor named.
        ''' </summary>
        Public Function CapStartCapture(ByVal idSensor As String) As Integer
            Capturando = True
            Return 0
        End Function

        Public Function CapStopCapture(ByVal idSensor As String) As Integer
            Capturando = False
            Return 0
        End Function

        ''' <summary>
        ''' Each image found in the folder is one finger on the sensor: FingerDown, ImageAcquired
        ''' (8-bit grey pixels, row by row) and FingerUp, after which the file is consumed.
        ''' </summary>
        Private Sub Sondeo_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Sondeo.Tick
            If Not Conectado Then
                Conectado = True
                RaiseEvent SensorPlug(Me, New _IGrFingerXCtrlEvents_SensorPlugEvent(IdSensor))
            End If
            If Not Capturando OrElse Not Directory.Exists(CarpetaLector) Then Exit Sub
            For Each Archivo As String In Directory.GetFiles(CarpetaLector).OrderBy(Function(a) File.GetLastWriteTimeUtc(a))
                If Not Extensiones.Contains(Path.GetExtension(Archivo).ToLower()) Then Continue For
                Dim Ancho, Alto As Integer
                Dim Pixeles As Byte()
                Try
                    Using Imagen As New Bitmap(Archivo)
                        Ancho = Imagen.Width
                        Alto = Imagen.Height
                        ReDim Pixeles(Ancho * Alto - 1)
                        For y As Integer = 0 To Alto - 1
                            For x As Integer = 0 To Ancho - 1
                                Dim Color As Color = Imagen.GetPixel(x, y)
                                Pixeles(y * Ancho + x) = CByte((CInt(Color.R) + Color.G + Color.B) \ 3)
                            Next
                        Next
                    End Using
                    File.Delete(Archivo)
                Catch ex As Exception
                    Continue For
                End Try
                RaiseEvent FingerDown(Me, New _IGrFingerXCtrlEvents_FingerDownEvent(IdSensor))
                RaiseEvent ImageAcquired(Me, New _IGrFingerXCtrlEvents_ImageAcquiredEvent(IdSensor, Ancho, Alto, Pixeles, 500))
                RaiseEvent FingerUp(Me, New _IGrFingerXCtrlEvents_FingerUpEvent(IdSensor))
                Exit For
            Next
        End Sub

        ''' <summary>
        ''' The template is the image's mean-free 16x16 grey grid. Returns the quality (0 low, 1
        ''' medium, 2 high, by contrast) or -108 for an image with no contrast.
        ''' </summary>
        Public Function Extract(ByRef rawImage As Object, ByVal width As Integer, ByVal height As Integer, ByVal res As Integer, ByRef tpt As Object, ByRef tptSize As Integer, ByVal context As Integer) As Integer
            Dim Pixeles As Byte() = CType(rawImage, Byte())
            Dim Rejilla(Lado * Lado - 1) As Double
            For y As Integer = 0 To height - 1
                For x As Integer = 0 To width - 1
                    Rejilla((y * Lado \ height) * Lado + x * Lado \ width) += Pixeles(y * width + x)
                Next
            Next
            Dim Media As Double = Rejilla.Average()
            Dim Desvio As Double = Math.Sqrt(Rejilla.Select(Function(v) (v - Media) ^ 2).Average()) / (width * height / (Lado * Lado))
            If Desvio < 2 Then Return -108
            Dim Buffer As Byte() = CType(tpt, Byte())
            BitConverter.GetBytes(Cabecera).CopyTo(Buffer, 0)
            For i As Integer = 0 To Rejilla.Length - 1
                BitConverter.GetBytes(CSng(Rejilla(i) - Media)).CopyTo(Buffer, 4 + 4 * i)
            Next
            tptSize = 4 + 4 * Rejilla.Length
            Return If(Desvio < 10, 0, If(Desvio < 30, 1, 2))
        End Function

        ''' <summary>
        ''' No picture is produced and handle is always Nothing, while the GrFinger control returns
        ''' the fingerprint image, with its biometric data drawn, as a picture handle.
        ''' </summary>
        Public Function BiometricDisplay(ByRef tptQuery As Object, ByRef rawImage As Object, ByVal width As Integer, ByVal height As Integer, ByVal res As Integer, ByVal hdc As Integer, ByRef handle As stdole.IPictureDisp, ByVal matchContext As Integer) As Integer
            handle = Nothing
            Return 0
        End Function

        ''' <summary>
        ''' handle is again Nothing here, while the GrFinger call turns the raw image into a
        ''' displayable picture.
        ''' </summary>
        Public Function CapRawImageToHandle(ByRef rawImage As Object, ByVal width As Integer, ByVal height As Integer, ByVal hdc As Integer, ByRef handle As stdole.IPictureDisp) As Integer
            handle = Nothing
            Return 0
        End Function

        ''' <summary>
        ''' Version 1.0 and the free edition are fixed values in this stub, whatever is installed;
        ''' the GrFinger control reports the installed library's real version and licence edition.
        ''' </summary>
        Public Function GetGrFingerVersion(ByRef majorVersion As Integer, ByRef minorVersion As Integer) As GrFingerXLib.GRConstants
            majorVersion = 1
            minorVersion = 0
            Return GrFingerXLib.GRConstants.GRFINGER_FREE
        End Function

        ''' <summary>
        ''' Only the threshold is kept, and the rotation tolerance and context are ignored, unlike
        ''' GrFinger, where the tolerance limits how much rotation matching accepts.
        ''' </summary>
        Public Function SetIdentifyParameters(ByVal identifyThreshold As Integer, ByVal identifyRotationTolerance As Integer, ByVal context As Integer) As Integer
            UmbralIdentificacion = identifyThreshold
            Return 0
        End Function

        Public Function IdentifyPrepare(ByRef tptQuery As Object, ByVal context As Integer) As Integer
            Buscada = Rejilla(tptQuery)
            Return If(Buscada Is Nothing, -5, 0)
        End Function

        ''' <summary>
        ''' 1 (match) when the score against the prepared template reaches the identify threshold.
        ''' </summary>
        Public Function Identify(ByRef tptReference As Object, ByRef score As Integer, ByVal context As Integer) As Integer
            score = Puntaje(Buscada, Rejilla(tptReference))
            Return If(score >= UmbralIdentificacion, 1, 0)
        End Function

        Public Function Verify(ByRef tptQuery As Object, ByRef tptReference As Object, ByRef score As Integer, ByVal context As Integer) As Integer
            score = Puntaje(Rejilla(tptQuery), Rejilla(tptReference))
            Return If(score >= UmbralVerificacion, 1, 0)
        End Function

        Private Shared Function Rejilla(ByVal Plantilla As Object) As Double()
            Dim Buffer As Byte() = TryCast(Plantilla, Byte())
            If Buffer Is Nothing OrElse Buffer.Length < 4 + 4 * Lado * Lado OrElse BitConverter.ToInt32(Buffer, 0) <> Cabecera Then Return Nothing
            Return Enumerable.Range(0, Lado * Lado).Select(Function(i) CDbl(BitConverter.ToSingle(Buffer, 4 + 4 * i))).ToArray()
        End Function

        ''' <summary>
        ''' The cube of the correlation of the two grids, as 0 to 100: samples of the same finger
        ''' score near 100, other fingers (whose correlation reaches about 0.5) stay near 10.
        ''' </summary>
        Private Shared Function Puntaje(ByVal a As Double(), ByVal b As Double()) As Integer
            If a Is Nothing OrElse b Is Nothing Then Return 0
            Dim Producto, NormaA, NormaB As Double
            For i As Integer = 0 To a.Length - 1
                Producto += a(i) * b(i)
                NormaA += a(i) * a(i)
                NormaB += b(i) * b(i)
            Next
            Return CInt(Math.Max(0, 100 * (Producto / Math.Sqrt(NormaA * NormaB)) ^ 3))
        End Function

    End Class

End Namespace

Namespace GrFingerXLib

    Public Enum GRConstants
        GR_DEFAULT_CONTEXT = 0
        GR_MATCH = 1
        GRFINGER_FULL = 1
        GRFINGER_LIGHT = 2
        GRFINGER_FREE = 3
    End Enum

End Namespace

Namespace stdole

    Public Interface IPictureDisp
        ReadOnly Property Handle As Integer
        ReadOnly Property hPal As Integer
    End Interface

End Namespace
