Imports System.Xml

Namespace MxStdBioSign

    ''' <summary>
    ''' Reads the point's configuration (Config\ConfXML.xml, root DATASET, one element per key) and
    ''' writes the client's Log.txt. The values are read once, when the object is built.
    ''' </summary>
    Public Class MxCL_ConfXML

        Private Const TamanoMaximoLog As Long = 3042000

        Public HttpColeccion As New List(Of String)
        Public Http1 As String = ""
        Public IDCliente As Long
        Public IDPunto As Long
        Public VersionUpgrade As String = ""
        Public ShowDialogSync As String = ""

        Public Sub New(ByVal RutaArchivoXML As String)
            Dim Documento As XmlDocument = Cargar(RutaArchivoXML)
            For i As Integer = 1 To 4
                Dim host As String = Valor(Documento, "HTTP" & i)
                If host <> "" Then HttpColeccion.Add(host)
                If i = 1 Then Http1 = host
            Next
            Long.TryParse(Valor(Documento, "IDCLIENTE"), IDCliente)
            Long.TryParse(Valor(Documento, "IDPUNTO"), IDPunto)
            VersionUpgrade = Valor(Documento, "NEWVERSION")
            ShowDialogSync = Valor(Documento, "SHOWDIALOGSYNC")
        End Sub

        ''' <summary>
        ''' The text of the first direct child of the root named Key: "" for an empty element,
        ''' Nothing for a missing one.
        ''' </summary>
        Public Function ExtraerValoresXML(ByVal RutaArchivoXML As String, ByVal Key As String) As String
            Return Valor(Cargar(RutaArchivoXML), Key)
        End Function

        Private Shared Function Cargar(ByVal RutaArchivoXML As String) As XmlDocument
            Dim Documento As New XmlDocument
            Documento.XmlResolver = Nothing
            Documento.Load(RutaArchivoXML)
            Return Documento
        End Function

        ''' <summary>
        ''' The first direct child of the root named Key, or Nothing.
        ''' </summary>
        Private Shared Function Elemento(ByVal Documento As XmlDocument, ByVal Key As String) As XmlNode
            For Each Nodo As XmlNode In Documento.DocumentElement.ChildNodes
                If Nodo.Name = Key Then Return Nodo
            Next
            Return Nothing
        End Function

        Private Shared Function Valor(ByVal Documento As XmlDocument, ByVal Key As String) As String
            Dim Nodo As XmlNode = Elemento(Documento, Key)
            Return If(Nodo Is Nothing, Nothing, Nodo.InnerText)
        End Function

        ''' <summary>
        ''' Sets the element Key (added when missing) and saves the file. A file left read-only is
        ''' written anyway and keeps its attributes.
        ''' </summary>
        Public Sub GrabaValoresXML(ByVal RutaArchivoXML As String, ByVal Key As String, ByVal Valor As String)
            Dim Documento As XmlDocument = Cargar(RutaArchivoXML)
            Dim Nodo As XmlNode = Elemento(Documento, Key)
            If Nodo Is Nothing Then Nodo = Documento.DocumentElement.AppendChild(Documento.CreateElement(Key))
            Nodo.InnerText = Valor
            Dim Atributos As FileAttributes = File.GetAttributes(RutaArchivoXML)
            File.SetAttributes(RutaArchivoXML, FileAttributes.Normal)
            Documento.Save(RutaArchivoXML)
            File.SetAttributes(RutaArchivoXML, Atributos)
        End Sub

        ''' <summary>
        ''' The stored SQW value, as it is.
        ''' </summary>
        Public Function SQW(ByVal RutaArchivoXML As String) As String
            Return ExtraerValoresXML(RutaArchivoXML, "SQW")
        End Function

        ''' <summary>
        ''' Appends one timestamped line to Ruta\Log.txt, as the client's EscribirLogAux does:
        ''' a text starting with "-" writes a separator, a log past 3042000 bytes starts over.
        ''' Failures are swallowed.
        ''' </summary>
        Public Sub EscribirLog(ByVal Ruta As String, ByVal Evento As String, ByVal Nivel As Integer)
            Dim Archivo As String = Ruta & "\Log.txt"
            Try
                Dim Rotado As Boolean = False
                If File.Exists(Archivo) AndAlso New FileInfo(Archivo).Length > TamanoMaximoLog Then
                    File.Delete(Archivo)
                    Rotado = True
                End If
                Directory.CreateDirectory(Ruta)
                Using Escritor As StreamWriter = File.AppendText(Archivo)
                    If Rotado Then Escritor.WriteLine(Now.ToString & ": Se ha rotado el Archivo de Log Automaticamente")
                    If Evento.Substring(0, 1) <> "-" Then
                        Escritor.WriteLine(Now.ToString & ": " & Evento)
                    Else
                        Escritor.WriteLine(Now.ToString & ": -----------------------------------------------------------------------")
                    End If
                End Using
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' EscribirLog into the Log folder of the application.
        ''' </summary>
        Public Sub EscribirLogs(ByVal Evento As String, ByVal Nivel As Integer)
            EscribirLog(AppDomain.CurrentDomain.BaseDirectory & "Log", Evento, Nivel)
        End Sub

    End Class

End Namespace
