Imports DordeRix

Public Class DordeRixTests
    ''' <summary>
    ''' In the Set section, yield (second field 1) becomes a parameter and planted (2) becomes
    ''' variable 6, cereal's parent is crop, and code with "*" has no element list. Element 4 has an
    ''' empty description, which the tests expect to fall back to its code POT. The last section
    ''' pairs set ids with element ids: region gets NL and BE, crop gets WHT and POT, cereal gets
    ''' WHT.
    ''' </summary>
    Private Const GrefText As String =
        "// test definition" & vbCrLf &
        "*!START Set" & vbCrLf &
        "1,0,1,""region"","""",""Region""" & vbCrLf &
        "2,0,1,""crop"","""",""Crop""" & vbCrLf &
        "3,0,1,""cereal"",""crop"",""Cereals""" & vbCrLf &
        "4,0,0,""code"",""*"",""Code""" & vbCrLf &
        "5,1,1,""yield"",""region,crop"",""Yield""" & vbCrLf &
        "6,2,1,""planted"",""region"",""Planted""" & vbCrLf &
        "*!!END" & vbCrLf &
        "*!START Element" & vbCrLf &
        "1,""NL"",""Netherlands""" & vbCrLf &
        "2,""BE"",""Belgium""" & vbCrLf &
        "3,""WHT"",""Wheat""" & vbCrLf &
        "4,""POT"",""""" & vbCrLf &
        "*!!END" & vbCrLf &
        "*!START Sets and Elements" & vbCrLf &
        "1,1" & vbCrLf & "1,2" & vbCrLf & "2,3" & vbCrLf & "2,4" & vbCrLf & "3,3" & vbCrLf &
        "*!!END" & vbCrLf

    Private Const GdxText As String =
        "GDXTEXT" & vbLf &
        "symbol region 0 1" & vbLf & "NL 0" & vbLf & "BE 0" & vbLf &
        "symbol yield 1 2" & vbLf &
        "NL WHT 8.5" & vbLf & "NL POT 40" & vbLf & "BE WHT 8" & vbLf & "BE RYE 7" & vbLf

    Private ReadOnly _files As New TestFiles

    ''' <summary>
    ''' Each call rewrites test.gdx and test.gref and builds a data set from both.
    ''' </summary>
    Private Function NewDataSet() As GDXDataSet
        Return New GDXDataSet(_files.Write("test.gdx", GdxText), _files.Write("test.gref", GrefText))
    End Function

    <Fact>
    Public Sub GrefLoadsSetsParametersVariablesAndMembers()
        Dim gref As New GREF
        Assert.True(gref.LoadFile(_files.Write("test.gref", GrefText)))
        ' Four sets: region, crop, cereal and code.
        Assert.Equal(4, gref.Sets.Count)
        Assert.Same(gref.SetsByName("crop"), gref.SetsByName("cereal").ParentSet)
        Assert.Same(gref.SetsByName("cereal"), gref.SetsByName("crop").ChildSets(0))
        Assert.True(gref.SetsByName("code").NoElementsList)
        Assert.True(gref.SetsByName("code").NotUsed)
        Assert.Equal(New String() {"region", "crop"}, gref.Parameters("yield").Sets.ConvertAll(Function(s) s.Name).ToArray())
        Assert.Equal("Planted", gref.Variables(6).Description)
        Assert.Equal("POT", gref.Elements(4).Description)
        ' Elements are keyed by code, in the order the file pairs them with the set.
        Assert.Equal(New String() {"NL", "BE"}, New List(Of String)(gref.Sets(1).Elements.Keys).ToArray())
        Assert.Equal(4, gref.Parameters("yield").DimensionTable.Rows.Count)
    End Sub

    <Fact>
    Public Sub GrefLoadStopsOnUnknownElementOrSet()
        Dim gref As New GREF
        ' Pairing set 2 with element 9, which does not exist, fails the load, and the error quotes
        ' the offending line.
        Assert.False(gref.LoadFile(_files.Write("element.gref", GrefText.Replace("2,4" & vbCrLf, "2,9" & vbCrLf))))
        Assert.Equal("File can't be loaded, reason: ELEMENT NOT FOUND: 2,9", gref.ErrorString)

        gref = New GREF
        ' A parameter over the undeclared set soil also fails, and no parameter is kept from the
        ' partial load.
        Assert.False(gref.LoadFile(_files.Write("set.gref", GrefText.Replace("""region,crop""", """region,soil"""))))
        Assert.StartsWith("File can't be loaded, reason: ", gref.ErrorString)
        Assert.Equal(0, gref.Parameters.Count)

        gref = New GREF
        Assert.False(gref.LoadFile(Path.Combine(_files.Folder, "none.gref")))
        ' A failed load of a missing file doesn't prevent a later successful load on the same GREF
        ' object.
        Assert.True(gref.LoadFile(_files.Write("test.gref", GrefText)))
    End Sub

    <Fact>
    Public Sub GdxListsParametersAndReadsTheirTable()
        Dim gdx As New GDX(_files.Write("test.gdx", GdxText))
        Assert.Equal(New String() {"yield"}, New List(Of String)(gdx.Parameters.Keys).ToArray())
        Assert.Equal(2, gdx.Parameters("yield").numberOfDimensions)
        Assert.Equal(4, gdx.GetRecordCountFor("yield"))
        Dim table As DataTable = gdx.CreateDataTableFor("yield")
        ' Columns are dim_1, dim_2 and value, rows follow file order, so row 1 is NL POT with 40
        ' as a Double.
        Assert.Equal("dim_1,dim_2,value", String.Join(",", Array.ConvertAll(table.Columns.Cast(Of DataColumn).ToArray(), Function(c) c.ColumnName)))
        Assert.Equal(New Object() {"NL", "POT", 40.0}, table.Rows(1).ItemArray)

        ' An unknown name returns -1 and sets ErrorString, while the parameter list stays as it
        ' was.
        Assert.Equal(-1, gdx.GetRecordCountFor("absent"))
        Assert.Equal("error retrieving parameter absent", gdx.ErrorString)
        Assert.Equal(1, gdx.getParametersNames().Count)
        gdx.Close()
    End Sub

    <Fact>
    Public Sub GdxReportsMissingAndMalformedFiles()
        ' A missing gdx is reported through ErrorString, not an exception, and then no gref
        ' definition is loaded.
        Dim missing As New GDXDataSet(Path.Combine(_files.Folder, "none.gdx"), "none.gref")
        Assert.Equal("File " & Path.Combine(_files.Folder, "none.gdx") & " not found.", missing.ErrorString)
        Assert.Null(missing.GrefDefinition)

        ' The record has fewer fields than the yield records in GdxText; the result is no
        ' parameters and an error number in ErrorString.
        Dim malformed As New GDX(_files.Write("bad.gdx", "GDXTEXT" & vbLf & "symbol yield 1 2" & vbLf & "NL 1" & vbLf))
        Assert.Equal(0, malformed.Parameters.Count)
        Assert.Equal("Error openread GDX file: errnum = 1", malformed.ErrorString)
    End Sub

    <Fact>
    Public Sub DataSetReplacesCodesByDescriptions()
        Dim data As GDXDataSet = NewDataSet()
        Assert.Equal("", data.ErrorString)
        ' With the gref loaded, columns take the set names and codes become element descriptions,
        ' so BE becomes Belgium and row 3 reads Belgium, RYE, 7.0.
        data.GetDatableForParameter("yield")
        Assert.Equal("region", data.GridDataTable.Columns(0).ColumnName)
        Assert.Equal(New Object() {"Belgium", "RYE", 7.0}, data.GridDataTable.Rows(3).ItemArray)

        ' Passing True makes the same call throw KeyNotFoundException on the same file the call
        ' without it read fine.
        Assert.Throws(Of KeyNotFoundException)(Sub() NewDataSet().GetDatableForParameter("yield", True))
    End Sub

    <Fact>
    Public Sub ViewForParameterFiltersOnDescriptions()
        Dim data As GDXDataSet = NewDataSet()
        ' Filter keys are 0-based dimension indexes and values are the allowed descriptions.
        Dim filter As New Dictionary(Of Integer, ArrayList)
        filter.Add(0, New ArrayList From {"Netherlands"})
        filter.Add(1, New ArrayList From {"Wheat", "POT", "O'Neil"})
        data.GetViewForParameter("yield", filter)
        ' Each dimension becomes "column IN (…)" joined by AND, with single quotes doubled (O'Neil
        ' gives 'O''Neil'); NL WHT and NL POT are the 2 rows that pass.
        Assert.Equal("region IN ('Netherlands') AND crop IN ('Wheat','POT','O''Neil') ", data.GridDataview.RowFilter)
        Assert.Equal(2, data.GridDataview.Count)

        Dim naked As New GDXDataSet(_files.Write("test.gdx", GdxText))
        ' Without a gref the filter goes on dim_ column names and raw codes: WHT keeps NL WHT and
        ' BE WHT.
        naked.GetViewForParameter("yield", New Dictionary(Of Integer, ArrayList) From {{1, New ArrayList From {"WHT"}}})
        Assert.Equal("dim_2 IN ('WHT') ", naked.GridDataview.RowFilter)
        Assert.Equal(2, naked.GridDataview.Count)
    End Sub

    <Fact>
    Public Sub DimensionsXmlWithAndWithoutDefinition()
        Dim xml As New Xml.XmlDocument
        xml.LoadXml(NewDataSet().GetDimensionsXMLFileFor("yield"))
        ' One Dimension per set of the parameter; cereal is nested inside crop's Dimension, and
        ' elements carry their gref ids (POT is 4).
        Assert.Equal(2, xml.SelectNodes("/Dimensions/Dimension").Count)
        Assert.Equal("cereal", xml.SelectSingleNode("/Dimensions/Dimension[DimensionName='crop']/Dimensions/Dimension/DimensionName").InnerText)
        Assert.Equal("4", xml.SelectSingleNode("//Element[ElementName='POT']/ElementID").InnerText)

        ' Without a gref, dimensions are named dim_n and elements come from the data; B&E reads
        ' back intact, so the XML escapes it.
        Dim naked As New GDXDataSet(_files.Write("test.gdx", GdxText.Replace("BE", "B&E")))
        naked.GetDatableForParameter("yield")
        xml.LoadXml(naked.GetDimensionsXMLFileFor("yield"))
        Assert.Equal("dim_1", xml.SelectSingleNode("/Dimensions/Dimension/DimensionName").InnerText)
        Assert.Equal("NL,B&E", String.Join(",", Array.ConvertAll(xml.SelectNodes("/Dimensions/Dimension[1]//ElementName").Cast(Of Xml.XmlNode).ToArray(), Function(n) n.InnerText)))
    End Sub

    <Fact>
    Public Sub StarSetKeepsCodesBesideTheDimensionTable()
        Dim star As DataSet = NewDataSet().StarSet("yield")
        ' Table 0 keeps the data with codes such as NL; table 1 holds the yield dimension table,
        ' whose row 2 is id 1, code WHT, description Wheat.
        Assert.Equal("NL", star.Tables(0).Rows(0)(0))
        Assert.Equal(4, star.Tables(1).Rows.Count)
        Assert.Equal(New Object() {1, "WHT", "Wheat"}, star.Tables(1).Rows(2).ItemArray)
    End Sub

    <Fact>
    Public Sub FileHandlerReadsAndChecksumsFiles()
        Dim aFile As String = _files.Write("a.txt", "abc")
        ' The checksum is uppercase hex; ReadFile gives the raw bytes.
        Assert.Equal("900150983CD24FB0D6963F7D28E17F72", FileHandler.GetCheckSum(aFile))
        Assert.Equal(New Byte() {97, 98, 99}, FileHandler.ReadFile(aFile))
        ' A missing file gives a string starting "error: " from GetCheckSum and Nothing from
        ' ReadFile, with no exception.
        Assert.StartsWith("error: ", FileHandler.GetCheckSum(Path.Combine(_files.Folder, "none.txt")))
        Assert.Null(FileHandler.ReadFile(Path.Combine(_files.Folder, "none.txt")))
    End Sub

    <Fact>
    Public Sub ProcessHandlerStartsAndWaits()
        ' An empty string means the process started; made.txt lands in the working folder given as
        ' third argument. The next line's check relies on the call having waited.
        Assert.Equal("", ProcessHandler.StartMyProcess("/bin/touch", "made.txt", _files.Folder, True))
        Assert.True(File.Exists(Path.Combine(_files.Folder, "made.txt")))
        Assert.NotEqual("", ProcessHandler.StartMyProcess(Path.Combine(_files.Folder, "none"), "", _files.Folder, True))
    End Sub

    <Fact>
    Public Sub SendFilesRoundTripIsByteIdentical()
        ' These bytes are written raw and must read back byte for byte after the XML round trip.
        Dim content As Byte() = {0, 1, 255, 60, 38, 13, 10}
        Dim aFile As String = Path.Combine(_files.Folder, "data.gdx")
        File.WriteAllBytes(aFile, content)
        Dim wrapper As New Xml.XmlDocument
        ' GetFiles takes the GetFileResult element, so GetFileXml's element is wrapped in one; the
        ' target is a fresh folder, so nothing there predates the call.
        wrapper.LoadXml("<GetFileResult>" & SendFiles.GetFileXml(New String() {aFile, _files.Write("b.mnu", "menu")}).OuterXml & "</GetFileResult>")
        Dim target As String = New TestFiles().Folder
        SendFiles.GetFiles(wrapper.DocumentElement, target)
        Assert.Equal(content, File.ReadAllBytes(Path.Combine(target, "data.gdx")))
        Assert.Equal("menu", File.ReadAllText(Path.Combine(target, "b.mnu")))
    End Sub

    <Fact>
    Public Sub StringForXmlEscapesOnce()
        ' Leading spaces are trimmed and the trailing one kept. Every &, <, ' and " is escaped
        ' exactly once, so an existing entity such as &lt; becomes &amp;lt;.
        Assert.Equal("&amp;lt;a&amp;amp;b&apos;&quot; ", Service.StringForXML("  &lt;a&amp;b'"" "))
    End Sub

    <Fact>
    Public Sub MailGoesThroughTheRelayAndFailsWithoutIt()
        Using relay As New Relay
            Assert.Equal("", Service.SendMailByTalraLio("dem@example.org", "user@example.org", "the doit file", "Doit file"))
            Assert.Contains("Subject: Doit file", relay.Mails().Single())
        End Using
        ' With the relay disposed nothing listens on port 25, and the call returns "mail mislukt"
        ' instead of throwing.
        Assert.Equal("mail mislukt", Service.SendMailByTalraLio("dem@example.org", "user@example.org", "the doit file", "Doit file"))
    End Sub
End Class
