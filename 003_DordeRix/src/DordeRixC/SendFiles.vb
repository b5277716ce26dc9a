Namespace Global.DordeRixC
    ''' <summary>
    ''' Packs files into one XML node and writes them out again:
    ''' &lt;Files&gt;&lt;File Name="a.gdx"&gt;base64 content&lt;/File&gt;...&lt;/Files&gt;
    ''' </summary>
    Public Class SendFiles
        ''' <summary>
        ''' Writes every File element below aXMLNode (or aXMLNode itself) into aFilePath, made when
        ''' missing, so a node wrapped in a web service result element works too.
        ''' </summary>
        Public Shared Sub GetFiles(ByVal aXMLNode As System.Xml.XmlNode, ByVal aFilePath As String)
            Dim fileNodes As New List(Of System.Xml.XmlNode)
            If aXMLNode.Name = "File" Then fileNodes.Add(aXMLNode)
            For Each aFileNode As System.Xml.XmlNode In aXMLNode.SelectNodes(".//File")
                fileNodes.Add(aFileNode)
            Next
            System.IO.Directory.CreateDirectory(aFilePath)
            For Each aFileNode As System.Xml.XmlNode In fileNodes
                Dim aFileName As String = System.IO.Path.GetFileName(aFileNode.Attributes("Name").Value)
                System.IO.File.WriteAllBytes(System.IO.Path.Combine(aFilePath, aFileName), Convert.FromBase64String(aFileNode.InnerText))
            Next
        End Sub

        Public Shared Function GetFileXml(ByVal files As String()) As System.Xml.XmlNode
            Dim doc As New System.Xml.XmlDocument
            Dim filesNode As System.Xml.XmlElement = doc.CreateElement("Files")
            doc.AppendChild(filesNode)
            For Each aFile As String In files
                Dim fileNode As System.Xml.XmlElement = doc.CreateElement("File")
                fileNode.SetAttribute("Name", System.IO.Path.GetFileName(aFile))
                fileNode.InnerText = Convert.ToBase64String(System.IO.File.ReadAllBytes(aFile))
                filesNode.AppendChild(fileNode)
            Next
            Return filesNode
        End Function
    End Class
End Namespace
