Imports System.Drawing
Imports System.Drawing.Imaging
Imports AxGrFingerXLib

''' <summary>
''' The stand-in reader for the tests: finger images made from a seed (the same seed is the same
''' finger, the sample number adds a little noise; finger 0 is a blank reading) and dropped into
''' the reader's folder.
''' </summary>
Public Module Lector

    Public Function NuevoLector() As AxGrFingerXCtrl
        ' The capture dialog loads its Aceptar image from beside the program's folder, which for
        ' the tests is the test host's.
        Dim Boton As String = Path.Combine(System.Windows.Forms.Application.StartupPath, "..", "img", "Botones", "Btn_Aceptar.png")
        If Not File.Exists(Boton) Then
            Directory.CreateDirectory(Path.GetDirectoryName(Boton))
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "img", "Botones", "Btn_Aceptar.png"), Boton)
        End If
        AxGrFingerXCtrl.CarpetaLector = Path.Combine(Path.GetTempPath(), "lector-" & Guid.NewGuid().ToString("N"))
        Return New AxGrFingerXCtrl
    End Function

    Public Function ImagenHuella(ByVal Dedo As Integer, ByVal Muestra As Integer) As Bitmap
        If Dedo = 0 Then Return New Bitmap(160, 160)
        Dim Imagen As New Bitmap(160, 200)
        Dim Forma As New Random(Dedo)
        Dim Ruido As New Random(Dedo Xor (Muestra * 65537))
        Using Lienzo As Graphics = Graphics.FromImage(Imagen)
            Lienzo.Clear(Color.White)
            For i As Integer = 1 To 25
                Dim Gris As Integer = Forma.Next(0, 200)
                Lienzo.FillEllipse(New SolidBrush(Color.FromArgb(Gris, Gris, Gris)), Forma.Next(-20, 150), Forma.Next(-20, 190), Forma.Next(20, 70), Forma.Next(20, 70))
            Next
            For i As Integer = 1 To 300
                Dim Gris As Integer = Ruido.Next(0, 256)
                Lienzo.FillRectangle(New SolidBrush(Color.FromArgb(Gris, Gris, Gris)), Ruido.Next(0, 160), Ruido.Next(0, 200), 2, 2)
            Next
        End Using
        Return Imagen
    End Function

    ''' <summary>
    ''' Puts the finger on the sensor: the image appears in the folder whole.
    ''' </summary>
    Public Sub PonerDedo(ByVal Dedo As Integer, ByVal Muestra As Integer)
        Directory.CreateDirectory(AxGrFingerXCtrl.CarpetaLector)
        Dim Temporal As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".png")
        ImagenHuella(Dedo, Muestra).Save(Temporal, ImageFormat.Png)
        File.Move(Temporal, Path.Combine(AxGrFingerXCtrl.CarpetaLector, Guid.NewGuid().ToString("N") & ".png"))
    End Sub

    ''' <summary>
    ''' The template that the reader extracts from the image, as Capturadora keeps it.
    ''' </summary>
    Public Function PlantillaDe(ByVal Lector As AxGrFingerXCtrl, ByVal Dedo As Integer, ByVal Muestra As Integer) As PrilaVia.Definiciones_Generales.TTemplate
        Dim Imagen As Bitmap = ImagenHuella(Dedo, Muestra)
        Dim Pixeles(Imagen.Width * Imagen.Height - 1) As Byte
        For y As Integer = 0 To Imagen.Height - 1
            For x As Integer = 0 To Imagen.Width - 1
                Dim c As Color = Imagen.GetPixel(x, y)
                Pixeles(y * Imagen.Width + x) = CByte((CInt(c.R) + c.G + c.B) \ 3)
            Next
        Next
        Dim Plantilla As New PrilaVia.Definiciones_Generales.TTemplate
        Dim Tamano As Integer
        Lector.Extract(Pixeles, Imagen.Width, Imagen.Height, 500, Plantilla.tpt, Tamano, 0)
        Plantilla.Size = Tamano
        Plantilla.CRC32 = New PrilaVia.CRC32().GetCRC32(Plantilla.tpt)
        Return Plantilla
    End Function

    ''' <summary>
    ''' Runs Pasos one by one on the UI thread (a step returning False is tried again) while
    ''' Accion shows its modal windows.
    ''' </summary>
    Public Function ConPasos(Of T)(ByVal Accion As Func(Of T), ByVal ParamArray Pasos As Func(Of Boolean)()) As T
        Dim Siguiente As Integer = 0
        Dim Reloj As New System.Windows.Forms.Timer With {.Interval = 300}
        AddHandler Reloj.Tick, Sub()
                                   If Siguiente < Pasos.Length AndAlso Pasos(Siguiente)() Then Siguiente += 1
                               End Sub
        Reloj.Start()
        Try
            Return Accion()
        Finally
            Reloj.Stop()
            Reloj.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' A step that puts the finger on the sensor while the capture dialog is open, once the
    ''' previous image was consumed; a dialog whose capture is complete takes no more.
    ''' </summary>
    Public Function Soltar(ByVal Dedo As Integer, ByVal Muestra As Integer) As Func(Of Boolean)
        Return Function()
                   If Directory.Exists(AxGrFingerXCtrl.CarpetaLector) AndAlso Directory.GetFiles(AxGrFingerXCtrl.CarpetaLector).Length > 0 Then Return False
                   Dim Dialogo As PrilaVia.frmCaptura = Abierta(Of PrilaVia.frmCaptura)()
                   If Dialogo Is Nothing Then Return False
                   If Dialogo.CapturaOk Then Return True
                   PonerDedo(Dedo, Muestra)
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' A step that presses a button of the open form F once it is enabled (and the reader's
    ''' folder is empty).
    ''' </summary>
    Public Function Pulsar(Of F As System.Windows.Forms.Form)(ByVal Boton As Func(Of F, System.Windows.Forms.Control)) As Func(Of Boolean)
        Return Function()
                   Dim Ventana As F = Abierta(Of F)()
                   If Ventana Is Nothing OrElse (Directory.Exists(AxGrFingerXCtrl.CarpetaLector) AndAlso Directory.GetFiles(AxGrFingerXCtrl.CarpetaLector).Length > 0) OrElse Not Boton(Ventana).Enabled Then Return False
                   Ventana.BeginInvoke(New Action(AddressOf CType(Boton(Ventana), System.Windows.Forms.Button).PerformClick))
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' A step that runs Accion on the open form F, after the step (a step must not wait in the
    ''' modal windows that its action opens).
    ''' </summary>
    Public Function EnVentana(Of F As System.Windows.Forms.Form)(ByVal Accion As Action(Of F)) As Func(Of Boolean)
        Return Function()
                   Dim Ventana As F = Abierta(Of F)()
                   If Ventana Is Nothing Then Return False
                   Ventana.BeginInvoke(New Action(Sub() Accion(Ventana)))
                   Return True
               End Function
    End Function

    Public Mensajes As New List(Of String)

    ''' <summary>
    ''' A step that answers the open message box (its text goes to Mensajes).
    ''' </summary>
    Public Function Responder(Optional ByVal Respuesta As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.OK) As Func(Of Boolean)
        Return Function()
                   Dim Caja As System.Windows.Forms.Form = System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().FirstOrDefault(Function(v) v.GetType().Name = "MessageBoxForm" AndAlso v.Visible)
                   If Caja Is Nothing Then Return False
                   Dim Campo = Function(Nombre As String) Caja.GetType().GetField(Nombre, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Caja)
                   Mensajes.Add(CStr(Campo("msgbox_text")))
                   Dim Elegido As System.Windows.Forms.Button = CType(Campo("buttons"), System.Windows.Forms.Button()).First(Function(b) b IsNot Nothing AndAlso b.Text.Replace("&", "") = Respuesta.ToString())
                   Caja.BeginInvoke(New Action(AddressOf Elegido.PerformClick))
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' A valid RUT with that body.
    ''' </summary>
    Public Function Rut(ByVal Cuerpo As Long) As String
        Return Cuerpo & "-" & "0123456789K".First(Function(d) New MxStdBioSign.MxCl_Validar("", "").Valida_Rut(CStr(Cuerpo), CStr(d)))
    End Function

    Public Function Abierta(Of F As System.Windows.Forms.Form)() As F
        Return System.Windows.Forms.Application.OpenForms.OfType(Of F)().FirstOrDefault()
    End Function

End Module
