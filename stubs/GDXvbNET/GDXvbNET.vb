''' <summary>
''' Stand-in for the GDX API of the GAMS system (GDXvbNET), which can't be had here. It has only
''' the members that DordeRix's GDX class calls, and reads GDX data from a plain text file of its
''' own instead of the binary GDX format:
'''
'''   GDXTEXT                       first line, always
'''   * a comment                   lines starting with * and empty lines are skipped
'''   symbol price 1 2              a symbol: name, type (1 = parameter), number of dimensions
'''   a x 1.5                       its records: one label per dimension, then the value
'''
''' Fields are separated by spaces or tabs, values use a decimal point. A missing file gives
''' error number 2, a malformed one error number 1.
''' </summary>
Public Class GDXvbNET

    Private Class GdxSymbol
        Public Name As String
        Public Type As Integer
        Public Dimensions As Integer
        Public Records As New List(Of String())
    End Class

    Private Class GdxFile
        Public Symbols As New List(Of GdxSymbol)
        Public Labels As New HashSet(Of String)
        Public ReadSymbol As GdxSymbol
        Public ReadPosition As Integer
    End Class

    Private Shared ReadOnly _files As New Dictionary(Of IntPtr, GdxFile)
    Private Shared _lastHandle As Integer = 0

    Public Function gdxcreate(ByRef pgdx As IntPtr, ByRef msg As String) As Integer
        SyncLock _files
            _lastHandle += 1
            pgdx = New IntPtr(_lastHandle)
            _files.Add(pgdx, New GdxFile)
        End SyncLock
        msg = ""
        Return 1
    End Function

    Public Function gdxfree(ByRef pgdx As IntPtr) As Integer
        SyncLock _files
            _files.Remove(pgdx)
        End SyncLock
        pgdx = IntPtr.Zero
        Return 1
    End Function

    Public Shared Function gdxopenread(ByRef pgdx As IntPtr, ByVal filename As String, ByRef errnr As Integer) As Integer
        Dim gdx As GdxFile = Handle(pgdx)
        errnr = 0
        If filename Is Nothing OrElse Not System.IO.File.Exists(filename) Then
            errnr = 2
            Return 0
        End If
        Dim lines As String() = System.IO.File.ReadAllLines(filename)
        If lines.Length = 0 OrElse lines(0).Trim <> "GDXTEXT" Then
            errnr = 1
            Return 0
        End If
        Dim symbols As New List(Of GdxSymbol)
        Dim labels As New HashSet(Of String)
        For lineNr As Integer = 1 To lines.Length - 1
            Dim line As String = lines(lineNr).Trim
            If line.Length = 0 OrElse line.StartsWith("*") Then Continue For
            Dim fields As String() = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If fields(0) = "symbol" Then
                Dim symbol As New GdxSymbol
                If fields.Length <> 4 OrElse Not Integer.TryParse(fields(2), symbol.Type) _
                   OrElse Not Integer.TryParse(fields(3), symbol.Dimensions) OrElse symbol.Dimensions < 0 Then
                    errnr = 1
                    Return 0
                End If
                symbol.Name = fields(1)
                symbols.Add(symbol)
            Else
                Dim value As Double
                If symbols.Count = 0 OrElse fields.Length <> symbols(symbols.Count - 1).Dimensions + 1 _
                   OrElse Not Double.TryParse(fields(fields.Length - 1), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, value) Then
                    errnr = 1
                    Return 0
                End If
                For i As Integer = 0 To fields.Length - 2
                    labels.Add(fields(i))
                Next
                symbols(symbols.Count - 1).Records.Add(fields)
            End If
        Next
        gdx.Symbols = symbols
        gdx.Labels = labels
        Return 1
    End Function

    Public Shared Function gdxsysteminfo(ByRef pgdx As IntPtr, ByRef symcnt As Integer, ByRef uelcnt As Integer) As Integer
        Dim gdx As GdxFile = Handle(pgdx)
        symcnt = gdx.Symbols.Count
        uelcnt = gdx.Labels.Count
        Return 1
    End Function

    ''' <summary>
    ''' Symbols are numbered from 1 in the order of the file.
    ''' </summary>
    Public Function gdxsymbolinfo(ByRef pgdx As IntPtr, ByVal synr As Integer, ByRef syid As String, ByRef dimen As Integer, ByRef typ As Integer) As Integer
        Dim gdx As GdxFile = Handle(pgdx)
        If synr < 1 OrElse synr > gdx.Symbols.Count Then Return 0
        Dim symbol As GdxSymbol = gdx.Symbols(synr - 1)
        syid = symbol.Name
        dimen = symbol.Dimensions
        typ = symbol.Type
        Return 1
    End Function

    ''' <summary>
    ''' Starts reading the records of symbol synr from the first one, and gives their count.
    ''' </summary>
    Public Shared Function gdxdatareadstrstart(ByRef pgdx As IntPtr, ByVal synr As Integer, ByRef nrrecs As Integer) As Integer
        Dim gdx As GdxFile = Handle(pgdx)
        If synr < 1 OrElse synr > gdx.Symbols.Count Then Return 0
        gdx.ReadSymbol = gdx.Symbols(synr - 1)
        gdx.ReadPosition = 0
        nrrecs = gdx.ReadSymbol.Records.Count
        Return 1
    End Function

    ''' <summary>
    ''' Gives the next record's labels and its value (in values(0)); 0 after the last record.
    ''' </summary>
    Public Function gdxdatareadstr(ByRef pgdx As IntPtr, ByRef keystr As String(), ByRef values As Double(), ByRef dimfrst As Integer) As Integer
        Dim gdx As GdxFile = Handle(pgdx)
        If gdx.ReadSymbol Is Nothing OrElse gdx.ReadPosition >= gdx.ReadSymbol.Records.Count Then Return 0
        Dim record As String() = gdx.ReadSymbol.Records(gdx.ReadPosition)
        For i As Integer = 0 To record.Length - 2
            keystr(i) = record(i)
        Next
        values(0) = Double.Parse(record(record.Length - 1), Globalization.CultureInfo.InvariantCulture)
        gdx.ReadPosition += 1
        dimfrst = 1
        Return 1
    End Function

    Public Shared Function gdxclose(ByRef pgdx As IntPtr) As Integer
        Dim gdx As GdxFile = Handle(pgdx)
        gdx.ReadSymbol = Nothing
        Return 0
    End Function

    Private Shared Function Handle(ByRef pgdx As IntPtr) As GdxFile
        SyncLock _files
            Return _files(pgdx)
        End SyncLock
    End Function
End Class
