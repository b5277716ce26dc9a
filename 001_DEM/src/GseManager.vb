' Runs one scenario session: Go downloads the version files and every scenario file listed in the
' DoIt XML, starts the viewer with arguments built from DoIt values, and then handles any changed_
' files left in the scenario folder. A changed .mnu file is uploaded as is, while a changed .gdx
' file is first merged locally into the base inputs file, then uploaded, and then a merge task is
' queued on the model server. CompareScenariosAL is filled while files are downloaded and read
' when the viewer's arguments are built, so the download must run first. Every step reports
' failure as a message string, where empty means success, and callers stop at the first non-empty
' one.
Imports System.IO
Imports System.Text
Public Class GseManager
    Inherits Manager
    ''' <summary>
    ''' Set only by the two-argument constructor; it makes VersionID and BaseScenarioID use paths
    ''' without the leading "DoIt/" element.
    ''' </summary>
    Private OldDoItVersion As Boolean = False
    ''' <summary>
    ''' Holds CompareScenario values and is appended to in GetActualFilesScenarioFromServer only
    ''' when the DoIt lists more than one scenario; a non-zero Count switches the viewer to compare,
    ''' read-only mode.
    ''' </summary>
    Private _CompareScenariosAL As New ArrayList
    Public Property CompareScenariosAL() As ArrayList
        Get
            Return _CompareScenariosAL
        End Get
        Set(ByVal Value As ArrayList)
            _CompareScenariosAL = Value
        End Set
    End Property

#Region "Structs"
    ''' <summary>
    ''' One entry becomes one "ID, ShortName" line of compare.gse.
    ''' </summary>
    Structure CompareScenario
        Dim ScenarioID As Integer
        Dim Scenario_ShortName As String
    End Structure

#End Region

    ''' <summary>
    ''' Starts and ends with a backslash because it is placed straight after ClientPath and straight
    ''' before a file name.
    ''' </summary>
    ReadOnly Property ClientScenarioPath() As String
        Get
            Return "\Scenarios\"
        End Get
    End Property

    ReadOnly Property ModelDataServerPath() As String
        Get
            Return "e:\Modeldata\_scenarioInputs\"
        End Get
    End Property

    ReadOnly Property ModelDataServerMainPath() As String
        Get
            Return "e:\Modeldata\"
        End Get
    End Property


    ''' <summary>
    ''' Read again from the DoIt on every access; it names the .elements, .gsepar and .gref files.
    ''' </summary>
    ReadOnly Property VersionID() As String
        Get
            If OldDoItVersion Then
                Return SelectSingleNode("ScenarioInformation/Scenarios/Version_ID").InnerText
            Else
                Return SelectSingleNode("DoIt/ScenarioInformation/Scenarios/Version_ID").InnerText
            End If
        End Get
    End Property
    ReadOnly Property BaseScenarioID() As String
        Get
            If OldDoItVersion Then
                Return SelectSingleNode("ScenarioInformation/Scenarios/Scenario_ID").InnerText
            Else
                Return SelectSingleNode("DoIt/ScenarioInformation/Scenarios/Scenario_ID").InnerText
            End If
        End Get
    End Property

    ReadOnly Property Viewer() As String
        Get
            Return ClientPath & "\dataexplorer.exe"
        End Get
    End Property

    Public Sub New(ByVal aDoIt As String)
        MyBase.New(aDoIt)
    End Sub
    ''' <summary>
    ''' Besides choosing the old XPaths, it sets the UserId that is passed to AddTask.
    ''' </summary>
    Public Sub New(ByVal aDoIt As String, ByVal aUserid As Integer)
        MyBase.New(aDoIt)
        UserId = aUserid
        OldDoItVersion = True
    End Sub



    ''' <summary>
    ''' Returns at once, saving no checksums, when neither changed file exists. For BaseScenarioID
    ''' 12, changed_12.mnu is uploaded for 12.mnu, then changed_12.gdx is merged into 12_Inputs.gdx
    ''' and a task is queued. After that the checksums of both 12_Inputs.gdx and 12.mnu are stored,
    ''' even when only one of them changed.
    ''' </summary>
    Public Function ProcessScenarioFiles() As String
        Dim ErrorMessage As String = ""
        If Not File.Exists(ClientPath & ClientScenarioPath & "changed_" & BaseScenarioID & ".gdx") And Not File.Exists(ClientPath & ClientScenarioPath & "changed_" & BaseScenarioID & ".mnu") Then Return ""
        If File.Exists(ClientPath & ClientScenarioPath & "changed_" & BaseScenarioID & ".mnu") Then
            ErrorMessage = DoProcessScenarioFiles("changed_" & BaseScenarioID & ".mnu", BaseScenarioID & ".mnu", False, BaseScenarioID)
            If ErrorMessage <> "" Then Return ErrorMessage
        End If

        If File.Exists(ClientPath & ClientScenarioPath & "changed_" & BaseScenarioID & ".gdx") Then
            ErrorMessage = DoProcessScenarioFiles("changed_" & BaseScenarioID & ".gdx", BaseScenarioID & "_Inputs.gdx", True, BaseScenarioID)
            If ErrorMessage <> "" Then Return ErrorMessage
        End If

        ErrorMessage = SaveCheckSumInDb(ClientPath & ClientScenarioPath, BaseScenarioID & "_Inputs.gdx")
        If ErrorMessage <> "" Then Return ErrorMessage
        ErrorMessage = SaveCheckSumInDb(ClientPath & ClientScenarioPath, BaseScenarioID & ".mnu")
        If ErrorMessage <> "" Then Return ErrorMessage
        Return ""
    End Function

    ''' <summary>
    ''' Runs merge, upload, task and delete in that order, and returns on the first error. The
    ''' changed file is deleted only after every step succeeds, so after a failure it stays and is
    ''' processed again next time. AScenarioID is converted implicitly from the BaseScenarioID
    ''' string.
    ''' </summary>
    Private Function DoProcessScenarioFiles(ByVal AFileName As String, ByVal ATargetFile As String, ByVal Merge As Boolean, ByVal AScenarioID As Integer) As String
        Dim ErrorMessage As String = ""
        If Merge = True Then
            ErrorMessage = MergeScenarioFiles(AFileName)
            If ErrorMessage <> "" Then Return ErrorMessage
        End If

        ' The upload comes before the task because the task names the uploaded file in
        ' Parameters(1).
        ErrorMessage = UploadFile(AFileName)
        If ErrorMessage <> "" Then Return ErrorMessage

        If Merge = True Then
            Dim DES As New DEM.DES.Service()
            Dim Lei As New Leigeneral.Service1()
            ' Declaring with bound 4 gives five elements, 0 to 4; only elements 0 to 3 are set
            ' below.
            Dim Parameters(4) As String
            Dim ErrorCode As String
            Dim TaskError As String
            Dim TaskId As Integer
            Parameters(0) = ".\_ScenarioInputs\" & ATargetFile
            Parameters(1) = AFileName
            Parameters(2) = ""
            Parameters(3) = ""

            Dim ModelServer As Integer = 0
            ' A non-empty return is an error text; on success, ModelServer holds the server the
            ' task is queued on.
            ErrorCode = DES.GetModelserver(AScenarioID, ModelServer)
            If ErrorCode <> String.Empty Then Return "Error while getting the model server: " & ErrorCode
            TaskError = Lei.AddTask(BaseScenarioID, UserId, Parameters, 4, 6, ModelServer, TaskId)
            If TaskError <> "" Then Return "error while making task for merging files at server, " & TaskError
        End If

        ' Deletes the local changed_ file, found under the same folder the merge and upload read
        ' from.
        File.Delete(ClientPath & ClientScenarioPath & AFileName)
        Return ""
    End Function

    ''' <summary>
    ''' Reads the whole local file into memory and writes it to the same name under
    ''' ModelDataServerPath. A false result from SaveFile and any exception both become message
    ''' text, so callers only need to check the string.
    ''' </summary>
    Public Function UploadFile(ByVal AFileName As String) As String
        Dim ErrorMessage As String = ""
        Try
            Dim Lei As New Leigeneral.Service1
            Dim XML As Byte() = DordeRix.FileHandler.ReadFile(ClientPath & ClientScenarioPath & AFileName)
            If Lei.SaveFile(ModelDataServerPath & AFileName, XML) = False Then
                ErrorMessage = "error while uploading " & AFileName & " to the server."
            End If
        Catch ex As Exception
            ErrorMessage = ex.Message
        End Try
        Return ErrorMessage
    End Function

    ''' <summary>
    ''' Used only for .gdx files; it merges the changed values into the local
    ''' BaseScenarioID_Inputs.gdx before that file's checksum is taken.
    ''' </summary>
    Public Function MergeScenarioFiles(ByVal AFileName As String) As String
        Dim ErrorMessage As String = ""
        Try
            ' For BaseScenarioID 12 and changed_12.gdx this gives ".\Scenarios\12_Inputs.gdx
            ' .\Scenarios\changed_12.gdx /run /move". It is relative to ClientPath, which is passed
            ' as the working directory.
            Dim Parameters As String = "." & ClientScenarioPath & BaseScenarioID & "_Inputs.gdx ." & ClientScenarioPath & AFileName & " /run /move"
            ' Any exception, for example when GDXmerge2.exe is missing, is returned as a message
            ' rather than thrown.
            ErrorMessage = DordeRix.ProcessHandler.StartMyProcess(ClientPath & "\GDXmerge2.exe", Parameters, ClientPath, True)

        Catch ex As Exception
            ErrorMessage = ex.Message
        End Try
        Return ErrorMessage
    End Function

    ''' <summary>
    ''' Rejects any checksum result that contains "error", is empty, or is one space. Only the bare
    ''' file name is stored under BaseScenarioID, not the folder.
    ''' </summary>
    Public Function SaveCheckSumInDb(ByVal APath As String, ByVal AFileName As String) As String
        Dim ErrorMessage As String = ""
        Dim DES As New DEM.DES.Service()
        Dim CheckSum As String = DordeRix.FileHandler.GetCheckSum(APath & AFileName)
        If CheckSum.IndexOf("error") >= 0 Or CheckSum = "" Or CheckSum = " " Then
            Return "error while getting checksum of file: " & APath & AFileName
        End If
        ErrorMessage = DES.SaveChecksumInDb(BaseScenarioID, AFileName, CheckSum)
        Return ErrorMessage
    End Function

    ''' <summary>
    ''' The viewer starts only after the downloads, because its arguments name the downloaded .gref
    ''' and .gsepar files and depend on CompareScenariosAL. Changed files are processed after the
    ''' viewer call, so any changed_ files present at that point are picked up.
    ''' </summary>
    Overrides Function Go(ByRef aForm As Mainform) As String
        Dim ErrorMessage As String = ""

        aForm.ProgressBar1.Maximum = 30
        aForm.ProgressBar1.Step = 10

        Cursor.Current = Cursors.WaitCursor

        'Get actual files from server
        aForm.ToolStripStatusLabel1.Text = "Downloading files from server, please be patient"
        aForm.Refresh()
        ErrorMessage = GetActualFilesFromServer()
        ' In a single-line If, the statements after the colon also belong to the If, so the label
        ' is set and the method returns only on error.
        If ErrorMessage.Length > 0 Then aForm.lblError.Text = ErrorMessage : Return ErrorMessage
        aForm.ProgressBar1.PerformStep()

        'start GUI
        aForm.ToolStripStatusLabel1.Text = "starting " & Viewer
        Cursor.Current = Cursors.Default

        aForm.Refresh()

        ErrorMessage = StartDataExplorer()
        If ErrorMessage.Length > 0 Then aForm.lblError.Text = ErrorMessage : Return ErrorMessage

        aForm.ProgressBar1.PerformStep()

        Cursor.Current = Cursors.WaitCursor
        aForm.ToolStripStatusLabel1.Text = "Processing changed scenario files"
        aForm.Refresh()
        ErrorMessage = ProcessScenarioFiles()
        If ErrorMessage.Length > 0 Then aForm.lblError.Text = ErrorMessage : Return ErrorMessage

        Return ""
    End Function

    ''' <summary>
    ''' For VersionID 5, the first call copies e:\Modeldata\_ScenarioStored\5.elements to
    ''' ClientPath\Scenarios\5.elements; .gsepar and .gref follow the same pattern. Scenario files
    ''' are fetched only if all three copies succeed.
    ''' </summary>
    Function GetActualFilesFromServer() As String
        Dim ErrorMessage As String = ""

        ErrorMessage = CopyFileFromServerToDisk(ClientPath & ClientScenarioPath & VersionID & ".elements", _
                                                ModelDataServerMainPath & "_ScenarioStored\" & VersionID & ".elements", _
                                                ClientPath & ClientScenarioPath, False)
        If ErrorMessage <> "" Then Return ErrorMessage
        ErrorMessage = CopyFileFromServerToDisk(ClientPath & ClientScenarioPath & VersionID & ".gsepar", _
                                                ModelDataServerMainPath & "_ScenarioStored\" & VersionID & ".gsepar", _
                                                ClientPath & ClientScenarioPath, True)
        If ErrorMessage <> "" Then Return ErrorMessage
        ErrorMessage = CopyFileFromServerToDisk(ClientPath & ClientScenarioPath & VersionID & ".gref", _
                                                ModelDataServerMainPath & "_ScenarioStored\" & VersionID & ".gref", _
                                                ClientPath & ClientScenarioPath, True)
        If ErrorMessage <> "" Then Return ErrorMessage

        ErrorMessage = GetActualFilesScenarioFromServer()

        Return ErrorMessage
    End Function

    ''' <summary>
    ''' ReadXml turns the DoIt into tables, and nesting gives the "Scenarios_ScenarioFiles" relation
    ''' used for each scenario's files. A file is downloaded when it is missing locally, or when its
    ''' stored checksum is not "1" and differs from the local checksum.
    ''' </summary>
    Private Function GetActualFilesScenarioFromServer() As String

        Dim ErrorMessage As String = ""
        Dim FileName As String, theFileLocation As String
        Dim CheckSum As String
        Dim XML As System.Xml.XmlNode
        Dim Service1 As New Leigeneral.Service1
        Dim ds As New DataSet
        Dim ExtraScenario As Boolean = False
        Try
            ds.ReadXml(DoitFile)
            ' With more than one scenario row, every row is added to the compare list, the base
            ' scenario included.
            If ds.Tables("Scenarios").Rows.Count > 1 Then ExtraScenario = True
            For Each AScenario As DataRow In ds.Tables("Scenarios").Rows
                Dim ACompareScenario As CompareScenario
                If ExtraScenario = True Then
                    ACompareScenario = New CompareScenario
                    ACompareScenario.ScenarioID = CInt(AScenario.Item("Scenario_ID").ToString)
                    ACompareScenario.Scenario_ShortName = AScenario.Item("Scenario_ShortName").ToString
                    CompareScenariosAL.Add(ACompareScenario)
                End If
                Dim ScenarioFiles As DataRow()
                ScenarioFiles = AScenario.GetChildRows("Scenarios_ScenarioFiles")
                For Each ScenarioFile As DataRow In ScenarioFiles
                    FileName = ScenarioFile.Item("FileName").ToString
                    theFileLocation = ClientPath & ClientScenarioPath & FileName
                    ' Both checks run before a file is fetched, so a name containing ".." cannot
                    ' write outside the local folder or read outside the server's main folder.
                    ' Files fetched for earlier rows stay on disk when a later row fails.
                    If Not IsInsideFolder(ClientPath & ClientScenarioPath, theFileLocation) Then
                        Return "invalid scenario file name: " & FileName
                    End If
                    If Not IsInsideFolder(ModelDataServerMainPath, ModelDataServerMainPath & ScenarioFile.Item("Folder").ToString & "\" & FileName) Then
                        Return "invalid scenario file location: " & ScenarioFile.Item("Folder").ToString & "\" & FileName
                    End If
                    If File.Exists(theFileLocation) Then
                        ' A stored checksum of "1" keeps the existing local copy without comparing
                        ' it.
                        If ScenarioFile.Item("CheckSum").ToString <> "1" Then
                            CheckSum = DordeRix.FileHandler.GetCheckSum(theFileLocation)
                            If CheckSum.IndexOf("error") >= 0 Then
                                Return "error while getting checksum of file " & theFileLocation
                            Else
                                If CheckSum <> ScenarioFile.Item("CheckSum").ToString Then
                                    XML = Service1.GetFile(ModelDataServerMainPath & ScenarioFile.Item("Folder").ToString & "\" & ScenarioFile.Item("FileName").ToString)
                                    DordeRix.SendFiles.GetFiles(XML, ClientPath & ClientScenarioPath)
                                End If
                            End If
                        End If
                    Else
                        XML = Service1.GetFile(ModelDataServerMainPath & ScenarioFile.Item("Folder").ToString & "\" & ScenarioFile.Item("FileName").ToString)
                        DordeRix.SendFiles.GetFiles(XML, ClientPath & ClientScenarioPath)
                    End If
                Next
            Next
            ' The success path returns here; the later Return is reached only through the Catch.
            Return ErrorMessage
        Catch ex As Exception
            ErrorMessage = ex.Message
        End Try
        Return ErrorMessage
    End Function

    ''' <summary>
    ''' Backslashes become the platform's separator, and GetFullPath resolves ".." before the
    ''' comparison. The separator is appended so that "C:\A\Scenarios" does not also match
    ''' "C:\A\ScenariosX\f.gdx". The comparison ignores case, as Windows paths do.
    ''' </summary>
    Private Function IsInsideFolder(ByVal ABasePath As String, ByVal APath As String) As Boolean
        Dim BaseFull As String = Path.GetFullPath(ABasePath.Replace("\"c, Path.DirectorySeparatorChar))
        If Not BaseFull.EndsWith(Path.DirectorySeparatorChar.ToString) Then BaseFull &= Path.DirectorySeparatorChar
        Return Path.GetFullPath(APath.Replace("\"c, Path.DirectorySeparatorChar)).StartsWith(BaseFull, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' For VersionID 5 and BaseScenarioID 12, with no outputs file and no compare list, the
    ''' arguments are ".\scenarios\ /gref=5.gref /gsecode=12 /parfile=5.gsepar /EDIT".
    ''' </summary>
    Public Function StartDataExplorer() As String



        Dim ErrorMessage As String = ""
        Dim sb As StringBuilder
        Dim i As Integer

        sb = New StringBuilder

        sb.Append(".\scenarios\")

        sb.Append(" /gref=")
        sb.Append(VersionID)
        sb.Append(".gref")

        sb.Append(" /gsecode=")
        sb.Append(BaseScenarioID)

        sb.Append(" /parfile=")
        sb.Append(VersionID)
        sb.Append(".gsepar")

        ' Editing is turned off once BaseScenarioID_Outputs.gdx exists locally or when scenarios
        ' are being compared.
        If File.Exists(ClientPath & ClientScenarioPath & BaseScenarioID & "_Outputs.gdx") Or CompareScenariosAL.Count > 0 Then
            sb.Append(" /NOEDIT")
        Else
            sb.Append(" /EDIT")
        End If

        If CompareScenariosAL.Count > 0 Then
            ' This StreamWriter constructor overwrites any earlier compare.gse, and the file is
            ' closed before the viewer starts.
            Dim SW As New System.IO.StreamWriter(ClientPath & ClientScenarioPath & "compare.gse")
            For i = 0 To CompareScenariosAL.Count - 1
                SW.WriteLine(CType(CompareScenariosAL(i), CompareScenario).ScenarioID & ", " & CType(CompareScenariosAL(i), CompareScenario).Scenario_ShortName)
            Next
            SW.Flush()
            SW.Close()
            sb.Append(" /gsecompare")
        End If

        ' Viewer goes apart from the arguments, so spaces in ClientPath need no quotes.
        ErrorMessage = DordeRix.ProcessHandler.StartMyProcess(Viewer, sb.ToString, ClientPath, True)

        Return ErrorMessage
    End Function
End Class
