' Replacement for the Nearest SOAP web service (webservicenearest.asmx), which can't be had here.
' A small HTTP listener on 127.0.0.1 (port 8080, or the first argument) answering the SOAP 1.1
' document/literal wrapped operations that NearestImporter's jobs call, as the proxy in
' src/NearestWebService/WebServiceNearest.vb lays them out. Its data lives in the POSTMANAGER
' database in PostgreSQL (connection string from POSTMANAGER_PG, see Operations.vb).
Imports System.Xml

Module Program

    Public Const ServiceNamespace As String = "http://www.simply-postcode-lookup.com/nearest/"
    Const SoapNamespace As String = "http://schemas.xmlsoap.org/soap/envelope/"

    Sub Main(ByVal Args() As String)
        Dim Port As String = If(Args.Length > 0, Args(0), "8080")
        Dim Listener As New System.Net.HttpListener
        Listener.Prefixes.Add("http://127.0.0.1:" & Port & "/")
        Listener.Start()
        Console.WriteLine("Nearest service listening on port " & Port)
        Do
            Dim Context As System.Net.HttpListenerContext = Listener.GetContext()
            System.Threading.ThreadPool.QueueUserWorkItem(Sub(State) Answer(Context))
        Loop
    End Sub

    ''' <summary>
    ''' Reads the operation element of the request's Body, runs it, and sends back its response
    ''' element, or a SOAP fault when the operation fails.
    ''' </summary>
    Private Sub Answer(ByVal Context As System.Net.HttpListenerContext)
        Dim Reply As String
        Try
            Dim Request As New XmlDocument
            Request.Load(Context.Request.InputStream)
            Dim Body As XmlElement = CType(Request.GetElementsByTagName("Body", SoapNamespace)(0), XmlElement)
            Dim Operation As XmlElement = Nothing
            For Each Child As XmlNode In Body.ChildNodes
                If TypeOf Child Is XmlElement Then Operation = CType(Child, XmlElement) : Exit For
            Next
            Dim Parameters As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each Child As XmlNode In Operation.ChildNodes
                If TypeOf Child Is XmlElement Then Parameters(Child.LocalName) = Child.InnerText
            Next
            Dim Outputs As List(Of KeyValuePair(Of String, Object)) = Operations.Run(Operation.LocalName, New Arguments(Parameters))
            Reply = Envelope(Operation.LocalName & "Response", Outputs)
            Context.Response.StatusCode = 200
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
            Reply = "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""" & SoapNamespace & """><soap:Body><soap:Fault><faultcode>soap:Server</faultcode><faultstring>" & System.Security.SecurityElement.Escape(ex.Message) & "</faultstring></soap:Fault></soap:Body></soap:Envelope>"
            Context.Response.StatusCode = 500
        End Try
        Dim Bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(Reply)
        Context.Response.ContentType = "text/xml; charset=utf-8"
        Context.Response.ContentLength64 = Bytes.Length
        Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
        Context.Response.Close()
    End Sub

    Private Function Envelope(ByVal ResponseName As String, ByVal Outputs As List(Of KeyValuePair(Of String, Object))) As String
        Dim Text As New System.IO.StringWriter
        Using Writer As XmlWriter = XmlWriter.Create(Text, New XmlWriterSettings With {.OmitXmlDeclaration = True})
            Writer.WriteStartElement("soap", "Envelope", SoapNamespace)
            Writer.WriteStartElement("soap", "Body", SoapNamespace)
            Writer.WriteStartElement(ResponseName, ServiceNamespace)
            For Each Output As KeyValuePair(Of String, Object) In Outputs
                Writer.WriteElementString(Output.Key, ServiceNamespace, XmlValue(Output.Value))
            Next
            Writer.WriteEndElement()
            Writer.WriteEndElement()
            Writer.WriteEndElement()
        End Using
        Return "<?xml version=""1.0"" encoding=""utf-8""?>" & Text.ToString()
    End Function

    Private Function XmlValue(ByVal Value As Object) As String
        If Value Is Nothing Then Return ""
        If TypeOf Value Is Boolean Then Return If(CBool(Value), "true", "false")
        Return Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture)
    End Function

End Module

''' <summary>
''' The parameters of one request by name; an absent one reads as empty or zero.
''' </summary>
Public Class Arguments

    Private Values As Dictionary(Of String, String)

    Public Sub New(ByVal Values As Dictionary(Of String, String))
        Me.Values = Values
    End Sub

    Public Function Text(ByVal Name As String) As String
        Dim Value As String = ""
        If Values.TryGetValue(Name, Value) Then Return Value
        Return ""
    End Function

    Public Function Number(ByVal Name As String) As Long
        If Text(Name) = "" Then Return 0
        Return Long.Parse(Text(Name), Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Function Real(ByVal Name As String) As Double
        If Text(Name) = "" Then Return 0
        Return Double.Parse(Text(Name), Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Function Flag(ByVal Name As String) As Boolean
        Return Text(Name).ToLowerInvariant() = "true" OrElse Text(Name) = "1"
    End Function

End Class
