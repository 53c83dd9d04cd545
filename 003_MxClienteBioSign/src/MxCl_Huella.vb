Imports OleDb

''' <summary>
''' The fingerprint of one finger (IdDedo 1 to 5 right thumb to little finger, 6 to 10 left), as
''' enrolment sends it to the server. IdHuella 0 means not yet on the server; an Eliminacion date
''' marks it deleted.
''' </summary>
Public Class MxCl_Huella

    Public IdHuella As Long
    Public IdPersonal As Long
    Public IdDedo As Long
    Public IdCRC32 As Long
    Public IdCliente As Long
    Public Huella As Byte()
    Public HuellaBMP As Byte()
    Public Resolucion As Long
    Public Actualizacion As String = ""
    Public Eliminacion As String = ""

    ''' <summary>
    ''' Writes the template of the local fingerprint Id.
    ''' </summary>
    Public Sub actualizar_Huella(ByVal Id As Long, ByVal Plantilla As Byte(), ByRef Conexion As OleDbConnection)
        MxMd_BD.Ejecutar(Conexion, "UPDATE MX03_HUELLA SET MX03_HUELLA=? WHERE MX03_ID=?", Plantilla, Id)
    End Sub

End Class
