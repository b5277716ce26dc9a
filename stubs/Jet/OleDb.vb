Imports System.Collections.Generic
Imports System.IO
Imports System.Text.RegularExpressions

' Stand-in for the Jet OLE DB provider, which is Windows' own (Mono's System.Data.OleDb throws "OleDb
' is not implemented"). ExcelToStars compiles it in when the build is not on Windows, and Visual
' Basic then takes these classes over System.Data's. It has only the members ExcelToStars calls:
' - an Excel 8.0 source (.xls) is read with ExcelDataReader: its tables are the sheets, named as Jet
'   names them ("Sheet1$"); the first row gives the column names (HDR=Yes), and a column whose
'   values are all numbers is a Double column, any other a String column;
' - an Access database is a text file of the stand-in's own: the first line "JET TEXT DATABASE",
'   then one line a table ("table", name, column definitions) or a row ("row", table, values),
'   its fields separated by tabs. It takes CREATE TABLE name(column TYPE, ...), a column name
'   plain or in brackets and a type of Jet's, and
'   INSERT INTO name SELECT * from [Excel 8.0;DATABASE=file;...].[sheet].
Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As Guid = New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
    End Class

    Public Class OleDbConnection
        Implements IDisposable

        Private Const DatabaseHeader As String = "JET TEXT DATABASE"
        Private _connectionString As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            _connectionString = connectionString
        End Sub

        Public Property ConnectionString() As String
            Get
                Return _connectionString
            End Get
            Set(ByVal value As String)
                _connectionString = value
            End Set
        End Property

        Friend ReadOnly Property DataSource() As String
            Get
                Dim builder As New Common.DbConnectionStringBuilder
                builder.ConnectionString = _connectionString
                Return CStr(builder("Data Source"))
            End Get
        End Property

        Friend ReadOnly Property IsExcel() As Boolean
            Get
                Return _connectionString.Contains("Excel 8.0")
            End Get
        End Property

        ''' <summary>
        ''' Fails as Jet does on a missing file, and on a database that is not in the stand-in's format.
        ''' </summary>
        Public Sub Open()
            If Not File.Exists(DataSource) Then Throw New FileNotFoundException("Could not find file '" & DataSource & "'.")
            If Not IsExcel AndAlso File.ReadAllLines(DataSource)(0) <> DatabaseHeader Then
                Throw New InvalidDataException("Unrecognized database format '" & DataSource & "'.")
            End If
        End Sub

        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
            Dim result As New DataTable("Tables")
            result.Columns.Add("TABLE_NAME", GetType(String))
            result.Columns.Add("TABLE_TYPE", GetType(String))
            For Each sheet As DataTable In Workbook.Read(DataSource).Tables
                result.Rows.Add(sheet.TableName, "TABLE")
            Next
            Return result
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Private _connection As OleDbConnection
        Private _commandText As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal commandText As String, ByVal connection As OleDbConnection)
            _commandText = commandText
            _connection = connection
        End Sub

        Public Property Connection() As OleDbConnection
            Get
                Return _connection
            End Get
            Set(ByVal value As OleDbConnection)
                _connection = value
            End Set
        End Property

        Public Property CommandText() As String
            Get
                Return _commandText
            End Get
            Set(ByVal value As String)
                _commandText = value
            End Set
        End Property

        ''' <summary>
        ''' Runs CREATE TABLE or INSERT INTO ... SELECT * on the database, and gives the number of
        ''' rows added.
        ''' </summary>
        Public Function ExecuteNonQuery() As Integer
            Dim database As String = _connection.DataSource
            Dim lines As New List(Of String)(File.ReadAllLines(database))
            Dim create As Match = Regex.Match(_commandText, "^\s*CREATE TABLE\s+(\w+)\s*\((.*)\)\s*;?\s*$", RegexOptions.IgnoreCase)
            Dim insert As Match = Regex.Match(_commandText, "^\s*INSERT INTO\s+(\w+)\s+SELECT \* from \[Excel 8\.0;DATABASE=([^;\]]*)[^\]]*\]\.\[([^\]]*)\]\s*;?\s*$", RegexOptions.IgnoreCase)
            If create.Success Then
                Dim tableName As String = create.Groups(1).Value
                If TableColumns(lines, tableName) IsNot Nothing Then Throw New InvalidOperationException("Table '" & tableName & "' already exists.")
                Dim definition As New List(Of String) From {"table", tableName}
                For Each column As String In Regex.Split(create.Groups(2).Value, ",(?![^\[]*\])")
                    If Not Regex.IsMatch(column, "^\s*(\w+|\[[^\]]+\])\s+(TEXT|MEMO|DOUBLE|SINGLE|LONG|INTEGER|BYTE|CURRENCY|DATETIME|BIT)(\(\d+\))?\s*$", RegexOptions.IgnoreCase) Then Throw New InvalidOperationException("Syntax error in field definition.")
                    definition.Add(column.Trim)
                Next
                File.AppendAllText(database, String.Join(vbTab, definition.ToArray) & Environment.NewLine)
                Return 0
            ElseIf insert.Success Then
                Dim tableName As String = insert.Groups(1).Value
                Dim columns As String() = TableColumns(lines, tableName)
                If columns Is Nothing Then Throw New InvalidOperationException("The Microsoft Jet database engine cannot find the input table or query '" & tableName & "'.")
                Dim sheet As DataTable = Workbook.Read(insert.Groups(2).Value).Tables(insert.Groups(3).Value)
                If sheet Is Nothing Then Throw New InvalidOperationException("The Microsoft Jet database engine could not find the object '" & insert.Groups(3).Value & "'.")
                If sheet.Columns.Count <> columns.Length Then Throw New InvalidOperationException("Number of query values and destination fields are not the same.")
                Dim rows As New Text.StringBuilder
                For Each row As DataRow In sheet.Rows
                    rows.AppendLine("row" & vbTab & tableName & vbTab & String.Join(vbTab, Array.ConvertAll(row.ItemArray, Function(item) Convert.ToString(item, Globalization.CultureInfo.InvariantCulture))))
                Next
                File.AppendAllText(database, rows.ToString)
                Return sheet.Rows.Count
            End If
            Throw New NotSupportedException("The Jet stand-in does not take: " & _commandText)
        End Function

        Private Shared Function TableColumns(ByVal lines As List(Of String), ByVal tableName As String) As String()
            For Each line As String In lines
                Dim fields As String() = line.Split(ControlChars.Tab)
                If fields(0) = "table" AndAlso String.Equals(fields(1), tableName, StringComparison.OrdinalIgnoreCase) Then
                    Return New List(Of String)(fields).GetRange(2, fields.Length - 2).ToArray
                End If
            Next
            Return Nothing
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly _selectCommand As OleDbCommand

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            _selectCommand = New OleDbCommand(selectCommandText, selectConnection)
        End Sub

        ''' <summary>
        ''' Takes "select * from [sheet]" on an Excel source and adds the sheet to the data set.
        ''' </summary>
        Public Function Fill(ByVal dataSet As DataSet) As Integer
            Dim sheetName As String = Regex.Match(_selectCommand.CommandText, "^\s*select \* from \[([^\]]*)\]\s*$", RegexOptions.IgnoreCase).Groups(1).Value
            _selectCommand.Connection.Open()
            Dim sheet As DataTable = Workbook.Read(_selectCommand.Connection.DataSource).Tables(sheetName)
            If sheet Is Nothing Then Throw New InvalidOperationException("The Microsoft Jet database engine could not find the object '" & sheetName & "'.")
            dataSet.Tables.Add(sheet.Copy)
            Return sheet.Rows.Count
        End Function
    End Class

    Friend Module Workbook
        ''' <summary>
        ''' Reads every sheet of an .xls file into a table named "sheet$", with the first row as
        ''' column names.
        ''' </summary>
        Function Read(ByVal fileName As String) As DataSet
            Dim result As New DataSet
            Using stream As FileStream = File.Open(fileName, FileMode.Open, FileAccess.Read)
                Using reader As ExcelDataReader.IExcelDataReader = ExcelDataReader.ExcelReaderFactory.CreateBinaryReader(stream)
                    Do
                        Dim cells As New List(Of Object())
                        While reader.Read()
                            Dim values(reader.FieldCount - 1) As Object
                            reader.GetValues(values)
                            cells.Add(values)
                        End While
                        result.Tables.Add(Sheet(reader.Name & "$", cells))
                    Loop While reader.NextResult()
                End Using
            End Using
            Return result
        End Function

        Private Function Sheet(ByVal tableName As String, ByVal cells As List(Of Object())) As DataTable
            Dim table As New DataTable(tableName)
            If cells.Count = 0 Then Return table
            For columnNr As Integer = 0 To cells(0).Length - 1
                Dim isNumber As Boolean = True
                For rowNr As Integer = 1 To cells.Count - 1
                    If Not IsDBNull(cells(rowNr)(columnNr)) AndAlso cells(rowNr)(columnNr) IsNot Nothing AndAlso Not TypeOf cells(rowNr)(columnNr) Is Double Then isNumber = False
                Next
                Dim header As Object = cells(0)(columnNr)
                table.Columns.Add(If(header Is Nothing OrElse IsDBNull(header), "F" & (columnNr + 1), header.ToString), If(isNumber, GetType(Double), GetType(String)))
            Next
            For rowNr As Integer = 1 To cells.Count - 1
                Dim row As DataRow = table.NewRow
                For columnNr As Integer = 0 To cells(0).Length - 1
                    If cells(rowNr)(columnNr) IsNot Nothing Then row(columnNr) = If(table.Columns(columnNr).DataType Is GetType(Double), cells(rowNr)(columnNr), cells(rowNr)(columnNr).ToString)
                Next
                table.Rows.Add(row)
            Next
            Return table
        End Function
    End Module
End Namespace
