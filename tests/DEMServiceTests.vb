Imports DEM

''' <summary>
''' GseManager and DEM's proxies against the model centre's stand-in, started for each test on a
''' data folder of its own.
''' </summary>
Public Class DEMServiceTests
    Implements IDisposable

    ''' <summary>
    ''' TestFiles makes a new temporary folder for each instance, and xUnit builds a new instance of
    ''' this class for each test, so every test gets its own server data folder.
    ''' </summary>
    Private ReadOnly _files As New TestFiles
    Private ReadOnly _data As String = Path.Combine(_files.Folder, "data")
    Private ReadOnly _client As String = Path.GetDirectoryName(GetType(Manager).Assembly.Location)
    ''' <summary>
    ''' Unlike _data, this Scenarios folder is shared by every test, so the constructor deletes and
    ''' recreates it before each one.
    ''' </summary>
    Private ReadOnly _scenarios As String = Path.Combine(_client, "Scenarios")
    Private ReadOnly _server As ModelCentre.Server

    Public Sub New()
        ' Every server file holds "server " plus its own name, so a test can tell a copy fetched
        ' from the server from a file that was already local.
        Directory.CreateDirectory(Path.Combine(_data, "_ScenarioStored"))
        Directory.CreateDirectory(Path.Combine(_data, "_scenarioInputs"))
        For Each versionFile As String In {"V1.elements", "V1.gsepar", "V1.gref"}
            File.WriteAllText(Path.Combine(_data, "_ScenarioStored", versionFile), "server " & versionFile)
        Next
        For Each scenarioFile As String In {"12_Inputs.gdx", "12.mnu", "13_Inputs.gdx"}
            File.WriteAllText(Path.Combine(_data, "_scenarioInputs", scenarioFile), "server " & scenarioFile)
        Next
        File.WriteAllText(Path.Combine(_data, "modelservers.txt"), "12 3" & vbLf)
        ' Leftovers from earlier tests in the shared client folder are cleared: local scenario
        ' files, and the logs that the recorder only ever appends to.
        If Directory.Exists(_scenarios) Then Directory.Delete(_scenarios, True)
        Directory.CreateDirectory(_scenarios)
        For Each log As String In Directory.GetFiles(_client, "*.log")
            File.Delete(log)
        Next
        ' The server is started only after its data folder is filled, and Dispose stops it after
        ' each test.
        _server = New ModelCentre.Server(_data)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _server.Stop()
    End Sub

    ''' <summary>
    ''' Each files entry is "name|folder|checksum". The folder defaults to _scenarioInputs and the
    ''' checksum to "0", so "12_Inputs.gdx" alone gives Folder _scenarioInputs and CheckSum 0, while
    ''' "12.mnu|_scenarioInputs|9001…" sets both fields. Names are pasted in unescaped.
    ''' </summary>
    Private Function Scenario(ByVal anId As Integer, ByVal aName As String, ByVal ParamArray files As String()) As String
        Dim result As String = "<Scenarios><Scenario_ID>" & anId & "</Scenario_ID><Version_ID>V1</Version_ID><Scenario_ShortName>" & aName & "</Scenario_ShortName>"
        For Each aFile As String In files
            Dim fields As String() = aFile.Split("|"c)
            result &= "<ScenarioFiles><FileName>" & fields(0) & "</FileName><Folder>" & If(fields.Length > 1, fields(1), "_scenarioInputs") & "</Folder><CheckSum>" & If(fields.Length > 2, fields(2), "0") & "</CheckSum></ScenarioFiles>"
        Next
        Return result & "</Scenarios>"
    End Function

    ''' <summary>
    ''' All the given Scenarios go into one ScenarioInformation element, in argument order; every
    ''' call overwrites the same doit.xml.
    ''' </summary>
    Private Function Manager(ByVal ParamArray scenarios As String()) As GseManager
        Return New GseManager(_files.Write("doit.xml", "<DoIt><ScenarioInformation>" & String.Join("", scenarios) & "</ScenarioInformation></DoIt>"))
    End Function

    ''' <summary>
    ''' Reads a file from the client Scenarios folder, and throws if the file was never fetched or
    ''' written there.
    ''' </summary>
    Private Function Local(ByVal aName As String) As String
        Return File.ReadAllText(Path.Combine(_scenarios, aName))
    End Function

    <Fact>
    Public Sub FetchingBringsVersionAndScenarioFiles()
        File.WriteAllText(Path.Combine(_scenarios, "V1.elements"), "local")
        File.WriteAllText(Path.Combine(_scenarios, "V1.gref"), "local")
        ' "abc" is given because its checksum, as FileHandlerReadsAndChecksumsFiles shows, is the
        ' one written for 12.mnu in the DoIt file below.
        File.WriteAllText(Path.Combine(_scenarios, "12.mnu"), "abc")
        Dim gse As GseManager = Manager(Scenario(12, "Base", "12_Inputs.gdx", "12.mnu|_scenarioInputs|900150983CD24FB0D6963F7D28E17F72"))
        ' An empty result means success. Existing V1.elements stays local while existing V1.gref
        ' is overwritten from the server. Missing V1.gsepar and 12_Inputs.gdx (checksum 0) are
        ' fetched, and 12.mnu is kept because its local checksum matches.
        Assert.Equal("", gse.GetActualFilesFromServer())
        Assert.Equal("local", Local("V1.elements"))
        Assert.Equal("server V1.gref", Local("V1.gref"))
        Assert.Equal("server V1.gsepar", Local("V1.gsepar"))
        Assert.Equal("server 12_Inputs.gdx", Local("12_Inputs.gdx"))
        Assert.Equal("abc", Local("12.mnu"))
    End Sub

    <Fact>
    Public Sub FetchingRefusesPathsLeadingOutOfTheirFolder()
        ' Both the file name and the folder are checked, the second message echoes folder\name,
        ' and neither refused call writes 12.mnu locally.
        Assert.Equal("invalid scenario file name: ..\12.mnu", Manager(Scenario(12, "Base", "..\12.mnu")).GetActualFilesFromServer())
        Assert.Equal("invalid scenario file location: _scenarioInputs\..\..\12.mnu", Manager(Scenario(12, "Base", "12.mnu|_scenarioInputs\..\..")).GetActualFilesFromServer())
        Assert.False(File.Exists(Path.Combine(_scenarios, "12.mnu")))
    End Sub

    <Fact>
    Public Sub ViewerStartsToEditOrCompare()
        Dim viewerLog As String = Path.Combine(_client, "dataexplorer.log")
        Assert.Equal("", Manager(Scenario(12, "Base")).StartDataExplorer())
        Assert.EndsWith("/gsecode=12 /parfile=V1.gsepar /EDIT", File.ReadAllText(viewerLog).Trim())

        File.WriteAllText(Path.Combine(_scenarios, "12_Outputs.gdx"), "")
        File.Delete(viewerLog)
        Assert.Equal("", Manager(Scenario(12, "Base")).StartDataExplorer())
        Assert.EndsWith("/NOEDIT", File.ReadAllText(viewerLog).Trim())

        File.Delete(viewerLog)
        ' With two scenarios the viewer gets /gsecompare, and compare.gse holds one "id, short
        ' name" line per scenario in DoIt order.
        Dim compare As GseManager = Manager(Scenario(12, "Base", "12_Inputs.gdx"), Scenario(13, "High yield", "13_Inputs.gdx"))
        Assert.Equal("", compare.GetActualFilesFromServer())
        Assert.Equal("", compare.StartDataExplorer())
        Assert.EndsWith("/NOEDIT /gsecompare", File.ReadAllText(viewerLog).Trim())
        Assert.Equal("12, Base" & Environment.NewLine & "13, High yield" & Environment.NewLine, Local("compare.gse"))
    End Sub

    <Fact>
    Public Sub ChangedFilesAreMergedUploadedAndRecorded()
        File.WriteAllText(Path.Combine(_scenarios, "12_Inputs.gdx"), "abc")
        File.WriteAllText(Path.Combine(_scenarios, "12.mnu"), "menu")
        File.WriteAllText(Path.Combine(_scenarios, "changed_12.gdx"), "changed gdx")
        File.WriteAllText(Path.Combine(_scenarios, "changed_12.mnu"), "changed mnu")
        Dim gse As GseManager = Manager(Scenario(12, "Base"))
        ' UserId 5 shows up as the third field of the line written to tasks.txt.
        gse.UserId = 5
        ' Success means that the changed_ files are uploaded to _scenarioInputs, GDXmerge2 runs on
        ' the input and changed gdx, and one task line is written. Checksums are recorded for
        ' 12_Inputs.gdx and 12.mnu, and the local changed_ files are removed.
        Assert.Equal("", gse.ProcessScenarioFiles())

        Assert.Equal("changed gdx", File.ReadAllText(Path.Combine(_data, "_scenarioInputs", "changed_12.gdx")))
        Assert.Equal("changed mnu", File.ReadAllText(Path.Combine(_data, "_scenarioInputs", "changed_12.mnu")))
        ' Mono's parsing of the argument string drops the backslashes of .\Scenarios\changed_12.gdx.
        Assert.EndsWith("12_Inputs.gdx .Scenarioschanged_12.gdx /run /move", File.ReadAllText(Path.Combine(_client, "GDXmerge2.log")).Trim())
        Assert.Equal("1 12 5 .\_ScenarioInputs\12_Inputs.gdx;changed_12.gdx;;; 4 6 3", File.ReadAllText(Path.Combine(_data, "tasks.txt")).Trim())
        Assert.Equal({"12 12_Inputs.gdx 900150983CD24FB0D6963F7D28E17F72", "12 12.mnu " & DordeRix.FileHandler.GetCheckSum(Path.Combine(_scenarios, "12.mnu"))},
                     File.ReadAllLines(Path.Combine(_data, "checksums.txt")))
        Assert.Empty(Directory.GetFiles(_scenarios, "changed_*"))
    End Sub

    <Fact>
    Public Sub ChangedFileStaysWhenAStepFails()
        File.WriteAllText(Path.Combine(_scenarios, "changed_13.gdx"), "changed gdx")
        ' The model server lookup fails first, so the changed file stays local and no task line is
        ' written.
        Assert.Equal("Error while getting the model server: no model server for scenario 13", Manager(Scenario(13, "High yield")).ProcessScenarioFiles())
        Assert.True(File.Exists(Path.Combine(_scenarios, "changed_13.gdx")))
        Assert.False(File.Exists(Path.Combine(_data, "tasks.txt")))

        File.WriteAllText(Path.Combine(_scenarios, "changed_12.gdx"), "changed gdx")
        Dim mergeTool As String = Path.Combine(_client, "GDXmerge2.exe")
        ' Moving the merge tool away makes the merge step fail; the Finally puts it back even when
        ' the assertion throws, so later tests still find it.
        File.Move(mergeTool, mergeTool & ".away")
        Try
            Assert.Equal("Cannot find the specified file", Manager(Scenario(12, "Base")).ProcessScenarioFiles())
        Finally
            File.Move(mergeTool & ".away", mergeTool)
        End Try
        ' A failed merge leaves the changed file local and puts nothing on the server.
        Assert.True(File.Exists(Path.Combine(_scenarios, "changed_12.gdx")))
        Assert.False(File.Exists(Path.Combine(_data, "_scenarioInputs", "changed_12.gdx")))
        Assert.False(File.Exists(Path.Combine(_data, "tasks.txt")))
    End Sub

    <Fact>
    Public Sub GoStepsTheProgressBarOrShowsTheError()
        Using form As New Mainform
            ' On success the progress bar stands at 20 and the status label shows "Processing
            ' changed scenario files".
            Assert.Equal("", Manager(Scenario(12, "Base", "12_Inputs.gdx")).Go(form))
            Assert.Equal(20, form.ProgressBar1.Value)
            Assert.Equal("Processing changed scenario files", form.ToolStripStatusLabel1.Text)
        End Using
        Using form As New Mainform
            ' A scenario file missing on the server makes Go return the error, copy it into
            ' lblError and leave the progress bar at 0.
            Dim answer As String = Manager(Scenario(12, "Base", "missing.gdx")).Go(form)
            Assert.Contains("file e:\Modeldata\_scenarioInputs\missing.gdx not found", answer)
            Assert.Equal(answer, form.lblError.Text)
            Assert.Equal(0, form.ProgressBar1.Value)
        End Using
    End Sub

    <Fact>
    Public Sub MailFromTheDoItFormReachesTheRelay()
        Using relay As New Relay
            ' The subject passed as third argument comes back as the Subject header of the single
            ' mail the relay received.
            Assert.Equal("", New DEM.Peltaro.Service1().SendMailByTalraLioForBRIVALIO("user@example.org", "the doit file" & Mainform.DEMVersion, "Doit file, error in application"))
            Assert.Contains("Subject: Doit file, error in application", relay.Mails().Single())
        End Using
    End Sub
End Class
