Imports DEM

Public Class DEMTests
    Private ReadOnly _files As New TestFiles

    <Fact>
    Public Sub GseManagerReadsCurrentAndOldDoItLayouts()
        Dim scenario As String = "<ScenarioInformation><Scenarios><Scenario_ID>12</Scenario_ID><Version_ID>V1</Version_ID></Scenarios></ScenarioInformation>"
        Dim current As New GseManager(_files.Write("doit.xml", "<DoIt>" & scenario & "</DoIt>"))
        Assert.Equal("V1", current.VersionID)
        Assert.Equal("12", current.BaseScenarioID)

        Dim old As New GseManager(_files.Write("old.xml", scenario), 7)
        Assert.Equal("V1", old.VersionID)
        Assert.Equal("12", old.BaseScenarioID)
        Assert.Equal(7, old.UserId)
    End Sub
End Class
