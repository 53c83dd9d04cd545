' Stand-in for the company's central server: the SOAP 1.1 document/literal web services that the
' client calls (https://localhost:<port>/WebService/<Service>.asmx), answered from its own store,
' an SQLite file with the point's tables (ZendaLor_Cliente.sql) and its own (Servidor.sql).
'   Servidor.exe <store> <seed.sql or -> <port> [<port> ...]
' The store is created when missing; the seed's statements run at every start. Each port needs
' the certificate that certificado.sh installs.
Imports System.Net
Imports System.Reflection

Public Module Programa

    Private Const Soap As String = "http://schemas.xmlsoap.org/soap/envelope/"

    Public Sub Main(ByVal Argumentos As String())
        Dim Carpeta As String = AppDomain.CurrentDomain.BaseDirectory
        If Not File.Exists(Argumentos(0)) Then Jet.Esquema.EjecutarScripts(Argumentos(0), Path.Combine(Carpeta, "ZendaLor_Cliente.sql"), Path.Combine(Carpeta, "Servidor.sql"))
        If Argumentos(1) <> "-" Then Jet.Esquema.EjecutarScripts(Argumentos(0), Argumentos(1))
        Almacen.Archivo = Argumentos(0)

        Dim Oyente As New HttpListener
        For Each Puerto As String In Argumentos.Skip(2)
            Oyente.Prefixes.Add("https://*:" & Puerto & "/")
        Next
        Oyente.Start()
        Console.WriteLine("Servidor escuchando en " & String.Join(", ", Argumentos.Skip(2)))
        While True
            Dim Contexto As HttpListenerContext = Oyente.GetContext()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Atender(Contexto))
        End While
    End Sub

    ''' <summary>
    ''' The service is the .asmx name of the path (any case), the method the body's element; the
    ''' parameters are its children, by name.
    ''' </summary>
    Private Sub Atender(ByVal Contexto As HttpListenerContext)
        Dim Respuesta As String
        Dim Estado As Integer = 200
        Try
            Dim Pedido As New XmlDocument
            Pedido.Load(Contexto.Request.InputStream)
            Dim Llamada As XmlElement = CType(Pedido.GetElementsByTagName("Body", Soap)(0).FirstChild, XmlElement)
            Dim Nombre As String = Path.GetFileNameWithoutExtension(Contexto.Request.Url.AbsolutePath)
            Dim Clase As Type = GetType(Programa).Assembly.GetTypes().First(Function(t) String.Compare(t.Name, Nombre, True) = 0 AndAlso t.Namespace = "Servidor.Servicios")
            Dim Metodo As MethodInfo = Clase.GetMethod(Llamada.LocalName, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
            Dim Valores As New List(Of Object)
            For Each Parametro As ParameterInfo In Metodo.GetParameters()
                Dim Elemento As XmlElement = Llamada.ChildNodes.OfType(Of XmlElement)().FirstOrDefault(Function(e) String.Compare(e.LocalName, Parametro.Name, True) = 0)
                Valores.Add(Leer(Elemento, Parametro.ParameterType))
            Next
            Dim Resultado As Object = Metodo.Invoke(Activator.CreateInstance(Clase), Valores.ToArray())
            Dim Contenido As String = ""
            If Metodo.ReturnType IsNot GetType(Void) AndAlso Resultado IsNot Nothing Then
                Contenido = "<" & Metodo.Name & "Result>" & Escribir(Resultado) & "</" & Metodo.Name & "Result>"
            End If
            Respuesta = "<" & Metodo.Name & "Response xmlns=""" & Llamada.NamespaceURI & """>" & Contenido & "</" & Metodo.Name & "Response>"
        Catch ex As Exception
            Dim Causa As Exception = If(ex.InnerException, ex)
            Console.WriteLine("Error: " & Causa.ToString())
            Estado = 500
            Respuesta = "<soap:Fault><faultcode>soap:Server</faultcode><faultstring>" & System.Security.SecurityElement.Escape(Causa.Message) & "</faultstring></soap:Fault>"
        End Try
        Dim Bytes As Byte() = Text.Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""" & Soap & """><soap:Body>" & Respuesta & "</soap:Body></soap:Envelope>")
        Contexto.Response.StatusCode = Estado
        Contexto.Response.ContentType = "text/xml; charset=utf-8"
        Try
            Contexto.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
            Contexto.Response.Close()
        Catch ex As Exception
            ' The client was closed before it read the answer (Mono wraps the IOException); the
            ' server goes on.
        End Try
    End Sub

    Private Function Leer(ByVal Elemento As XmlElement, ByVal Tipo As Type) As Object
        If Elemento Is Nothing Then Return If(Tipo.IsValueType, Activator.CreateInstance(Tipo), Nothing)
        Dim Texto As String = Elemento.InnerText
        Select Case Tipo
            Case GetType(Byte()) : Return Convert.FromBase64String(Texto)
            Case GetType(Boolean) : Return XmlConvert.ToBoolean(Texto)
            Case GetType(Date) : Return XmlConvert.ToDateTime(Texto, XmlDateTimeSerializationMode.Local)
            Case GetType(String) : Return Texto
            Case Else : Return Convert.ChangeType(Texto, Tipo, Globalization.CultureInfo.InvariantCulture)
        End Select
    End Function

    Private Function Escribir(ByVal Valor As Object) As String
        If TypeOf Valor Is Byte() Then Return Convert.ToBase64String(CType(Valor, Byte()))
        If TypeOf Valor Is Boolean Then Return XmlConvert.ToString(CBool(Valor))
        If TypeOf Valor Is Date Then Return XmlConvert.ToString(CDate(Valor), XmlDateTimeSerializationMode.Local)
        If TypeOf Valor Is DataSet Then
            ' The schema, then the diffgram: each its own document, without declaration.
            Dim Partes As New List(Of String)
            For Each Parte As Action(Of XmlWriter) In {New Action(Of XmlWriter)(AddressOf CType(Valor, DataSet).WriteXmlSchema), Sub(x) CType(Valor, DataSet).WriteXml(x, XmlWriteMode.DiffGram)}
                Dim Escritor As New StringWriter
                Using Xml As XmlWriter = XmlWriter.Create(Escritor, New XmlWriterSettings With {.OmitXmlDeclaration = True})
                    Parte(Xml)
                End Using
                Partes.Add(Escritor.ToString())
            Next
            ' The data set's elements have no namespace, unlike the element around them.
            Dim Nombre As String = CType(Valor, DataSet).DataSetName
            Return Partes(0) & New Text.RegularExpressions.Regex("<" & Nombre & "(?=[ />])").Replace(Partes(1), "<" & Nombre & " xmlns=""""", 1)
        End If
        Return System.Security.SecurityElement.Escape(Convert.ToString(Valor, Globalization.CultureInfo.InvariantCulture))
    End Function

End Module
