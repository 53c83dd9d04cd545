Imports System.Drawing

Public Module Definiciones_Generales


#Region "Estructuras"
    ''' <summary>
    ''' Reconocimiento treats a template as usable only when Size is above zero. New Byte(10000)
    ''' holds 10001 bytes, since VB array bounds are inclusive.
    ''' </summary>
    Public Class TTemplate
        'plantilla digitalizada
        Public tpt As Byte() = New Byte(10000) {}
        'tamaño de la plantilla
        Public Size As Long
        'Código para verificar integridad
        Public CRC32 As Long
    End Class

    Public Class HuellaDigital
        'plantilla digitalizada
        Public Template As New TTemplate
        'huella del sensor
        Public Imagen As System.Drawing.Image
        'plantilla gráfica
        Public ImagenPlantilla As System.Drawing.Image
        'dpi de la imagen
        Public Resolucion As Long
    End Class

    Public Structure RawImage
        Public img As System.Object
        Public width As Long
        Public height As Long
        Public res As Long
    End Structure

#End Region

End Module
