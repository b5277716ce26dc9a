Imports System.Xml

''' <summary>
''' Stand-in for the model centre's web services that DEM calls (DES, Leigeneral and Peltaro). It
''' answers their SOAP 1.1 document/literal requests on HttpListener, for the called operations
''' only. Server paths such as e:\Modeldata\_ScenarioStored\V1.gref map onto the data folder
''' given at the start (its _ScenarioStored\V1.gref). The data folder's modelservers.txt lists
''' "scenario server" pairs, one a line; checksums.txt and tasks.txt record what DEM saved.
''' Start: ModelCentre.exe dataFolder [prefix], the prefix by default http://localhost:8731/.
''' </summary>
Public Class Server
    Private Const SoapNamespace As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private ReadOnly _dataFolder As String
    Private ReadOnly _listener As New System.Net.HttpListener

    Public Shared Sub Main(ByVal args As String())
        Dim prefix As String = If(args.Length > 1, args(1), "http://localhost:8731/")
        Dim aServer As New Server(args(0), prefix)
        Console.WriteLine("Model centre stand-in on " & prefix & " with data in " & args(0))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Sub New(ByVal aDataFolder As String, Optional ByVal aPrefix As String = "http://localhost:8731/")
        _dataFolder = Path.GetFullPath(aDataFolder)
        _listener.Prefixes.Add(aPrefix)
        _listener.Start()
        Dim listening As New Threading.Thread(AddressOf Listen)
        listening.IsBackground = True
        listening.Start()
    End Sub

    Public Sub [Stop]()
        _listener.Close()
    End Sub

    ''' <summary>
    ''' Requests are served one at a time on this single background thread, so a slow operation
    ''' holds up every following call; an ASP.NET web service would run them concurrently.
    ''' </summary>
    Private Sub Listen()
        While _listener.IsListening
            Dim context As System.Net.HttpListenerContext
            Try
                context = _listener.GetContext()
            Catch ex As Exception
                Return
            End Try
            Dim status As Integer = 200
            Dim body As String
            Try
                Dim request As New XmlDocument
                request.Load(context.Request.InputStream)
                ' The operation is read from the first element inside soap:Body, and the
                ' SOAPAction header is ignored, whereas an ASP.NET web service by default routes a
                ' request by its SOAPAction.
                Dim operation As XmlElement = CType(request.GetElementsByTagName("Body", SoapNamespace)(0).FirstChild, XmlElement)
                body = "<" & operation.LocalName & "Response xmlns=""" & operation.NamespaceURI & """>" & Answer(operation) & "</" & operation.LocalName & "Response>"
            Catch ex As Exception
                status = 500
                body = "<soap:Fault><faultcode>soap:Server</faultcode><faultstring>" & Security.SecurityElement.Escape(ex.Message) & "</faultstring></soap:Fault>"
            End Try
            Console.WriteLine(status & " " & context.Request.Url.AbsolutePath)
            Dim reply As Byte() = Text.Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""" & SoapNamespace & """><soap:Body>" & body & "</soap:Body></soap:Envelope>")
            context.Response.StatusCode = status
            context.Response.ContentType = "text/xml; charset=utf-8"
            context.Response.OutputStream.Write(reply, 0, reply.Length)
            context.Response.Close()
        End While
    End Sub

    ''' <summary>
    ''' Does the operation's work and gives the response's elements.
    ''' </summary>
    Private Function Answer(ByVal operation As XmlElement) As String
        Select Case operation.LocalName
            Case "GetModelserver"
                Dim scenario As String = Value(operation, "Scenario_ID")
                For Each line As String In ReadLines("modelservers.txt")
                    Dim fields As String() = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                    If fields.Length = 2 AndAlso fields(0) = scenario Then
                        Return Result("GetModelserver", "") & "<AServerID>" & fields(1) & "</AServerID>"
                    End If
                Next
                Return Result("GetModelserver", "no model server for scenario " & scenario) & "<AServerID>0</AServerID>"
            Case "SaveChecksumInDb"
                Record("checksums.txt", Value(operation, "AScenarioID"), Value(operation, "AFileName"), Value(operation, "AChecksum"))
                Return Result("SaveChecksumInDb", "")
            Case "GetFile"
                Dim aFile As String = ServerPath(Value(operation, "AFileName"))
                If Not File.Exists(aFile) Then Throw New FileNotFoundException("file " & Value(operation, "AFileName") & " not found")
                Dim files As XmlElement = CType(DordeRix.SendFiles.GetFileXml(New String() {aFile}), XmlElement)
                files.SetAttribute("xmlns", "")
                Return "<GetFileResult>" & files.OuterXml & "</GetFileResult>"
            Case "SaveFile"
                Dim aFile As String = ServerPath(Value(operation, "AFileName"))
                Directory.CreateDirectory(Path.GetDirectoryName(aFile))
                File.WriteAllBytes(aFile, Convert.FromBase64String(Value(operation, "AContent")))
                Return Result("SaveFile", "true")
            Case "AddTask"
                Dim parameters As New List(Of String)
                For Each parameter As XmlNode In operation("AParameters", operation.NamespaceURI).ChildNodes
                    parameters.Add(parameter.InnerText)
                Next
                Dim taskId As Integer = ReadLines("tasks.txt").Length + 1
                Record("tasks.txt", taskId.ToString, Value(operation, "AScenarioID"), Value(operation, "AUserID"), String.Join(";", parameters.ToArray),
                       Value(operation, "ATaskType"), Value(operation, "APriority"), Value(operation, "AModelServer"))
                Return Result("AddTask", "") & "<ATaskID>" & taskId & "</ATaskID>"
            Case "SendMailByTalraLioForBRIVALIO"
                Return Result("SendMailByTalraLioForBRIVALIO", DordeRix.Service.SendMailByTalraLio("dem@modelcentre.example", Value(operation, "AToEmailAddress"), Value(operation, "AMessage"), Value(operation, "ASubject")))
        End Select
        Throw New NotSupportedException("operation " & operation.LocalName & " is not served")
    End Function

    Private Shared Function Value(ByVal operation As XmlElement, ByVal aName As String) As String
        Dim parameter As XmlElement = operation(aName, operation.NamespaceURI)
        Return If(parameter Is Nothing, "", parameter.InnerText)
    End Function

    Private Shared Function Result(ByVal operationName As String, ByVal aValue As String) As String
        Return "<" & operationName & "Result>" & Security.SecurityElement.Escape(aValue) & "</" & operationName & "Result>"
    End Function

    ''' <summary>
    ''' e:\Modeldata\_ScenarioStored\V1.gref becomes dataFolder/_ScenarioStored/V1.gref.
    ''' </summary>
    Private Function ServerPath(ByVal aServerPath As String) As String
        Const ModelData As String = "e:\Modeldata\"
        If Not aServerPath.StartsWith(ModelData, StringComparison.OrdinalIgnoreCase) Then Throw New ArgumentException("path " & aServerPath & " is not under " & ModelData)
        Return Path.Combine(_dataFolder, aServerPath.Substring(ModelData.Length).Replace("\"c, Path.DirectorySeparatorChar))
    End Function

    Private Function ReadLines(ByVal aName As String) As String()
        Dim aFile As String = Path.Combine(_dataFolder, aName)
        Return If(File.Exists(aFile), File.ReadAllLines(aFile), New String() {})
    End Function

    Private Sub Record(ByVal aName As String, ByVal ParamArray fields As String())
        File.AppendAllText(Path.Combine(_dataFolder, aName), String.Join(" ", fields) & Environment.NewLine)
    End Sub
End Class
