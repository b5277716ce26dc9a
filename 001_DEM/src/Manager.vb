Imports System.IO

''' <summary>
''' Base of the managers DEM runs: it holds the DoIt file, the client folder and the user, and
''' fetches files from the server.
''' </summary>
Public MustInherit Class Manager
    Private _doitFile As String
    Private _doit As New System.Xml.XmlDocument
    Private _userId As Integer

    Public ReadOnly Property DoitFile() As String
        Get
            Return _doitFile
        End Get
    End Property

    ''' <summary>
    ''' The folder DEM.exe runs from, without a trailing backslash.
    ''' </summary>
    Public ReadOnly Property ClientPath() As String
        Get
            Return Path.GetDirectoryName(GetType(Manager).Assembly.Location)
        End Get
    End Property

    Public Property UserId() As Integer
        Get
            Return _userId
        End Get
        Set(ByVal Value As Integer)
            _userId = Value
        End Set
    End Property

    Public Sub New(ByVal aDoIt As String)
        _doitFile = aDoIt
        _doit.Load(aDoIt)
    End Sub

    ''' <summary>
    ''' The XPath starts at the document, so it names the root element first.
    ''' </summary>
    Public Function SelectSingleNode(ByVal xpath As String) As System.Xml.XmlNode
        Return _doit.SelectSingleNode(xpath)
    End Function

    ''' <summary>
    ''' An existing local file is kept unless overwrite is set. Returns "" or the error's text.
    ''' </summary>
    Public Function CopyFileFromServerToDisk(ByVal aLocalFile As String, ByVal aServerFile As String, ByVal aLocalFolder As String, ByVal overwrite As Boolean) As String
        If File.Exists(aLocalFile) And Not overwrite Then Return ""
        Try
            Dim Lei As New Leigeneral.Service1
            DordeRix.SendFiles.GetFiles(Lei.GetFile(aServerFile), aLocalFolder)
        Catch ex As Exception
            Return ex.Message
        End Try
        Return ""
    End Function

    Public MustOverride Function Go(ByRef aForm As Mainform) As String
End Class
