Imports DEM

Public Class DEMTests
    ''' <summary>
    ''' A fresh temporary folder per test, since xUnit builds a new instance for each test.
    ''' </summary>
    Private ReadOnly _files As New TestFiles

    <Fact>
    Public Sub GseManagerReadsCurrentAndOldDoItLayouts()
        Dim scenario As String = "<ScenarioInformation><Scenarios><Scenario_ID>12</Scenario_ID><Version_ID>V1</Version_ID></Scenarios></ScenarioInformation>"
        Dim current As New GseManager(_files.Write("doit.xml", "<DoIt>" & scenario & "</DoIt>"))
        Assert.Equal("V1", current.VersionID)
        Assert.Equal("12", current.BaseScenarioID)

        ' The older layout has ScenarioInformation as its root instead of inside DoIt, and the
        ' second constructor argument becomes UserId.
        Dim old As New GseManager(_files.Write("old.xml", scenario), 7)
        Assert.Equal("V1", old.VersionID)
        Assert.Equal("12", old.BaseScenarioID)
        Assert.Equal(7, old.UserId)
    End Sub

    <Fact>
    Public Sub PrintGoesOnToAPageForEachPart()
        Using form As New ShowDoitForm, page As New Drawing.Bitmap(850, 1100), graphics As Drawing.Graphics = Drawing.Graphics.FromImage(page)
            form.TextBox1.Text = String.Join(Environment.NewLine, Enumerable.Range(1, 200).Select(Function(i) "line " & i))
            ' The handler is private, so it is called by reflection.
            Dim printPage As Reflection.MethodInfo = GetType(ShowDoitForm).GetMethod("PrintDocument1_PrintPage", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Dim pages As Integer = 0
            Dim e As Drawing.Printing.PrintPageEventArgs
            Do
                ' A new PrintPageEventArgs per page, as the printing system would pass it.
                e = New Drawing.Printing.PrintPageEventArgs(graphics, New Drawing.Rectangle(100, 100, 650, 900), New Drawing.Rectangle(0, 0, 850, 1100), Nothing)
                printPage.Invoke(form, New Object() {form, e})
                pages += 1
            Loop While e.HasMorePages And pages < 10
            Assert.Equal(4, pages)
        End Using
    End Sub
End Class
