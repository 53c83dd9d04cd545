''' <summary>
''' Subclasses AxHost to expose its protected shared conversions publicly, turning .NET Image
''' objects into COM IPictureDisp pictures and back; the constructor only supplies a class id.
''' </summary>
Public Class ImageConverter
    Inherits System.Windows.Forms.AxHost

    Public Sub New()
        MyBase.New("59EE46BA-677D-4d20-BF10-8D8067CB8B33")
    End Sub

    Public Shared Function ImageToIPictureDisp(ByVal Image As System.Drawing.Image) As stdole.IPictureDisp
        Return DirectCast(GetIPictureDispFromPicture(Image), stdole.IPictureDisp)
    End Function

    Public Shared Function IPictureDispToImage(ByVal Image As stdole.IPictureDisp) As System.Drawing.Image
        Return GetPictureFromIPictureDisp(Image)
    End Function
End Class
