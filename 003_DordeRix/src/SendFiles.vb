''' <summary>
''' Forwards both calls unchanged to DordeRixC.SendFiles.
''' </summary>
Public Class SendFiles
    Public Shared Sub GetFiles(ByRef aXMLNode As System.Xml.XmlNode, ByRef aFilePath As String)
        Global.DordeRixC.SendFiles.GetFiles(aXMLNode, aFilePath)
    End Sub

    Public Shared Function GetFileXml(ByVal files As String()) As System.Xml.XmlNode
        Return Global.DordeRixC.SendFiles.GetFileXml(files)
    End Function
End Class
