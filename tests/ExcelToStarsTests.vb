Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' The form's own handlers, with the Jet stand-in and the template where the form reads it.
''' </summary>
Public Class ExcelToStarsTests
    ''' <summary>
    ''' Each test writes its databases into its own temporary folder.
    ''' </summary>
    Private ReadOnly _files As New TestFiles
    ''' <summary>
    ''' The xls inputs come from the data folder beside the test assembly.
    ''' </summary>
    Private ReadOnly _data As String = Path.Combine(Path.GetDirectoryName(GetType(ExcelToStarsTests).Assembly.Location), "data")
    ''' <summary>
    ''' The form is never shown; its handlers are invoked directly on this instance.
    ''' </summary>
    Private ReadOnly _form As New ExcelToStars.ExcelToStars

    Public Sub New()
        ' The form looks for the template with FileInfo, which Mono finds by its literal name, and
        ' copies it with File.Copy, which Mono maps onto folders: both go in the working directory.
        Dim template As String = Path.Combine(Path.GetDirectoryName(GetType(ExcelToStars.ExcelToStars).Assembly.Location), "empty.mdb")
        Directory.CreateDirectory("n:/appl/ExcelToStars")
        File.Copy(template, "n:/appl/ExcelToStars/empty.mdb", True)
        ' /bin/cp gets both paths single-quoted, so the backslashes stay part of the file name in
        ' the working directory; the constructor waits for cp before any test runs.
        Process.Start(New ProcessStartInfo("/bin/cp", "'" & template & "' 'n:\appl\ExcelToStars\empty.mdb'") With {.UseShellExecute = False}).WaitForExit()
    End Sub

    ''' <summary>
    ''' Runs a handler of the form, closing each message box it shows.
    ''' </summary>
    Private Sub Handle(ByVal handlerName As String, ByVal e As EventArgs)
        ' The timer ticks on the message loop that a modal message box keeps running, so every 100
        ' ms it closes each open form except the one under test; the Using disposes it so it can't
        ' fire into the next test.
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        For Each aForm As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                            If aForm IsNot _form Then aForm.Close()
                                        Next
                                    End Sub
            closer.Start()
            ' Handlers are private, so they are reached by reflection with the form itself as
            ' sender.
            GetType(ExcelToStars.ExcelToStars).GetMethod(handlerName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(_form, New Object() {_form, e})
        End Using
    End Sub

    ''' <summary>
    ''' Fills the four text boxes and clicks Transport; TxtError comes back empty on success and
    ''' holds the message otherwise.
    ''' </summary>
    Private Function Transport(ByVal population As String, ByVal sample As String, ByVal folder As String, ByVal name As String) As String
        _form.TxtExcelLand.Text = population
        _form.TxtExcelBin.Text = sample
        _form.TxtAccess.Text = folder
        _form.TxtNewDB.Text = name
        Handle("BtnTransport_Click", EventArgs.Empty)
        Return _form.TxtError.Text
    End Function

    <Fact>
    Public Sub TransportMakesTheDatabaseWithBothTables()
        ' The written .mdb is a text rendering: a header line, then per table a "table" line with
        ' bracketed, typed columns and one "row" line per sheet row, population before sample.
        Assert.Equal("", Transport(Path.Combine(_data, "population.xls"), Path.Combine(_data, "sample.xls"), _files.Folder, "stars.mdb"))
        Dim database As String() = File.ReadAllLines(Path.Combine(_files.Folder, "stars.mdb"))
        ' Whole numbers come out without decimals (1, 800) and fractions as written (1200.5,
        ' 950.25).
        Assert.Equal({"JET TEXT DATABASE",
                      "table" & vbTab & "population" & vbTab & "[region] DOUBLE" & vbTab & "[area] DOUBLE" & vbTab & "[farms] DOUBLE",
                      "row" & vbTab & "population" & vbTab & "1" & vbTab & "1200.5" & vbTab & "30",
                      "row" & vbTab & "population" & vbTab & "2" & vbTab & "800" & vbTab & "21",
                      "row" & vbTab & "population" & vbTab & "3" & vbTab & "950.25" & vbTab & "25",
                      "table" & vbTab & "sample" & vbTab & "[region] DOUBLE" & vbTab & "[farm] DOUBLE" & vbTab & "[weight] DOUBLE",
                      "row" & vbTab & "sample" & vbTab & "1" & vbTab & "101" & vbTab & "2.5",
                      "row" & vbTab & "sample" & vbTab & "1" & vbTab & "102" & vbTab & "3",
                      "row" & vbTab & "sample" & vbTab & "2" & vbTab & "201" & vbTab & "1.5"}, database)
    End Sub

    <Fact>
    Public Sub ChecksStopTheTransport()
        Dim population As String = Path.Combine(_data, "population.xls")
        Dim sample As String = Path.Combine(_data, "sample.xls")
        Dim missing As String = Path.Combine(_files.Folder, "missing")
        ' Each check stops the transport with its own message: a missing sample gives "file … does
        ' not exist", a missing Access folder "folder …".
        Assert.Equal("Transport failed, reason no Excel BIN file.", Transport(population, "", _files.Folder, "stars.mdb"))
        Assert.Equal("Transport failed, reason no Excel Landbouwtelling file.", Transport("", sample, _files.Folder, "stars.mdb"))
        Assert.Equal("Transport failed, reason no path to Access database.", Transport(population, sample, "", "stars.mdb"))
        Assert.Equal("Transport failed, reason file " & missing & " does not exist.", Transport(population, missing, _files.Folder, "stars.mdb"))
        Assert.Equal("Transport failed, reason folder " & missing & " does not exist.", Transport(population, sample, missing, "stars.mdb"))
        Assert.Equal("Transport failed, reason no name for new database is entered.", Transport(population, sample, _files.Folder, ""))
        ' No check lets anything be written to the output folder.
        Assert.Empty(Directory.GetFiles(_files.Folder))
    End Sub

    <Fact>
    Public Sub DatabaseNameGetsTheMdbExtension()
        ' A name without an extension gets .mdb, another extension is replaced by it, and an
        ' existing .mdb is left alone.
        For Each name As String() In {New String() {"stars", "stars.mdb"}, New String() {"data.xls", "data.mdb"}, New String() {"stars.mdb", "stars.mdb"}}
            _form.TxtNewDB.Text = name(0)
            ' The Validating handler takes a CancelEventArgs.
            Handle("TxtNewDB_Validating", New System.ComponentModel.CancelEventArgs)
            Assert.Equal(name(1), _form.TxtNewDB.Text)
        Next
    End Sub

    <Fact>
    Public Sub TextColumnsAndNamesWithSpacesMakeTheTable()
        Assert.Equal("", Transport(Path.Combine(_data, "names.xls"), Path.Combine(_data, "sample.xls"), _files.Folder, "stars.mdb"))
        ' Text columns become TEXT, and names with spaces are kept whole inside brackets.
        Assert.Contains("table" & vbTab & "population" & vbTab & "[farm name] TEXT" & vbTab & "[area] DOUBLE" & vbTab & "[province] TEXT" & Environment.NewLine &
                        "row" & vbTab & "population" & vbTab & "North farm" & vbTab & "12.5" & vbTab & "Drenthe", File.ReadAllText(Path.Combine(_files.Folder, "stars.mdb")))
    End Sub

    <Fact>
    Public Sub FailedPopulationStopsTheTransport()
        Dim header As String = Path.Combine(_data, "header.xls")
        ' The database file is created, but after header.xls fails no sample table follows, and
        ' the message carries no error detail.
        Assert.Equal("Transport " & header & " to Stars failed.", Transport(header, Path.Combine(_data, "sample.xls"), _files.Folder, "stars.mdb"))
        Assert.DoesNotContain("table" & vbTab & "sample", File.ReadAllText(Path.Combine(_files.Folder, "stars.mdb")))

        Dim notExcel As String = _files.Write("text.xls", "not a workbook")
        ' A file that is not a workbook gives a message with the error text, and other.mdb is left
        ' without any table.
        Assert.StartsWith("Transport " & notExcel & " to Stars failed, error: ", Transport(notExcel, Path.Combine(_data, "sample.xls"), _files.Folder, "other.mdb"))
        Assert.DoesNotContain("table", File.ReadAllText(Path.Combine(_files.Folder, "other.mdb")))
    End Sub
End Class
