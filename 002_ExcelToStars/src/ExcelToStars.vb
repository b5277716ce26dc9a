Imports System.Data.OleDb
Imports System.IO


'Summary
'    Program to put Excel spreadsheets into tables
'History
'    14-10-2005 First version (on dBase IV?)
'    28-10-2006 Added transport BIN-file
'    25-1-2007  Used DAO, to reduce memory usage
'    11-11-2008 Modified for BIN, allow choosing name of new database
'    19-1-2009  Used OLEDB to copy data from Excel to Access

Public Class ExcelToStars

    Private Sub BtnChooseExcel_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
                            Handles BtnChooseExcel.Click

        TxtError.Text = ""
        ' The filter is set on each click because both Excel buttons share one dialog.
        OpenFileDialog1.Filter = "Excel files|*.xls"
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then TxtExcelLand.Text = OpenFileDialog1.FileName

    End Sub

    Private Sub BtnChooseAccess_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
                            Handles BtnChooseAccess.Click

        TxtError.Text = ""
        FolderBrowserDialog1.ShowDialog()
        TxtAccess.Text = FolderBrowserDialog1.SelectedPath

    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
                            Handles BtnCancel.Click
        Me.Close()
    End Sub

    Private Sub BtnTransport_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
                            Handles BtnTransport.Click

        Dim AProblem As String = ""

        ' Every exit path below sets the cursor back to Default before leaving.
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        TxtError.Text = ""

        'See if Transport is possible, i.e. Access folder and tables exist, Excel Bin and Land files too
        AProblem = CanTransportToStars()
        ' An empty result means go on. Any text is shown as the reason and stops the transport.
        If AProblem = "" Then
        Else
            TxtError.Text = "Transport failed, reason " & AProblem
            Cursor.Current = System.Windows.Forms.Cursors.Default
            Exit Sub
        End If

        'Copy generic DB population database
        AProblem = CopyDatabase()
        If AProblem = "" Then
        Else
            TxtError.Text = "Transport failed while copying database, reason " & AProblem
            Cursor.Current = System.Windows.Forms.Cursors.Default
            Exit Sub
        End If

        'Transport data into new Population database, use OLEDB
        FillDatabase(TxtExcelLand.Text, "population")

        'Transport data into new Sample database, use OLEDB
        ' FillDatabase reports a failure only in TxtError, which was cleared above, so a failed
        ' population stops the transport here too.
        If TxtError.Text = "" Then FillDatabase(TxtExcelBin.Text, "sample")
        If TxtError.Text <> "" Then
            Cursor.Current = System.Windows.Forms.Cursors.Default
            Exit Sub
        End If

        System.Windows.Forms.MessageBox.Show("Excel to Stars is ready!" & vbCr & _
                                             "Database " & TxtAccess.Text & "\" & TxtNewDB.Text & " is created.")
        Cursor.Current = System.Windows.Forms.Cursors.Default


    End Sub

    Private Sub FillDatabase(ByVal AnExcelFile As String, ByVal ATablename As String)

        Dim AcConn As OleDbConnection = New OleDbConnection

        Dim AMessage As String = ""
        Dim AcExcelSheetname As String = ""

        'Open Excel file to find the (one) sheet name
        Try
            AcExcelSheetname = GetSheetName(AnExcelFile)
        Catch exc As Exception
            TxtError.Text = "Transport " & AnExcelFile & " to Stars failed, error: " & exc.Message
            Exit Sub
        End Try

        'Create correct table
        If CreateTable(ATablename, AnExcelFile, AcExcelSheetname) Then
        Else
            ' CreateTable has already written the reason to TxtError, so nothing is loaded into a
            ' table that was not made.
            Exit Sub
        End If

        'Transport data from Excel sheet
        AcConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data " & _
                                  "Source=" & TxtAccess.Text & "\" & TxtNewDB.Text

        Using AcConn
            AcConn.Open()

            'Table is empty

            Using comm As New OleDbCommand()
                Dim AcInsertSql As String

                ' Jet reads the workbook straight from this bracketed source. HDR=YES takes the
                ' first row as column names, and IMEX=1 reads mixed-type columns as text. SELECT *
                ' fills columns by position, so the sheet must keep the column order CreateTable
                ' saw.
                AcInsertSql = "INSERT INTO " & ATablename & " SELECT * from " & _
                        "[Excel 8.0;DATABASE=" & AnExcelFile & ";HDR=YES;IMEX=1].[" & _
                        AcExcelSheetname & "];"

                comm.Connection = AcConn
                comm.CommandText = AcInsertSql
                Dim rowsAffected As Integer = 0
                Try
                    rowsAffected = comm.ExecuteNonQuery()
                Catch exc As Exception
                    rowsAffected = 0
                    AMessage = exc.Message
                End Try
                ' Zero rows covers both a failed insert and a sheet with only a header row. Both
                ' are reported as a failure.
                If rowsAffected = 0 Then
                    If AMessage = "" Then
                        TxtError.Text = "Transport " & AnExcelFile & " to Stars failed."
                    Else
                        TxtError.Text = "Transport " & AnExcelFile & " to Stars failed, error: " & AMessage
                    End If
                End If
            End Using
        End Using


    End Sub

    Private Sub BtnChooseExcelBIN_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
                            Handles BtnChooseExcelBIN.Click

        TxtError.Text = ""
        OpenFileDialog1.Filter = "Excel files|*.xls"
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then TxtExcelBin.Text = OpenFileDialog1.FileName

    End Sub

    Private Function CanTransportToStars() As String

        'Check if transport is possible

        If TxtExcelBin.Text = "" Then
            CanTransportToStars = "no Excel BIN file."
            Exit Function
        End If
        If TxtExcelLand.Text = "" Then
            CanTransportToStars = "no Excel Landbouwtelling file."
            Exit Function
        End If
        If TxtAccess.Text = "" Then
            CanTransportToStars = "no path to Access database."
            Exit Function
        End If

        If FileExists(TxtExcelBin.Text) Then
        Else
            CanTransportToStars = "file " & TxtExcelBin.Text & " does not exist."
            Exit Function
        End If
        If FileExists(TxtExcelLand.Text) Then
        Else
            CanTransportToStars = "file " & TxtExcelLand.Text & " does not exist."
            Exit Function
        End If

        If FolderExists(TxtAccess.Text) Then
        Else
            CanTransportToStars = "folder " & TxtAccess.Text & " does not exist."
            Exit Function
        End If
        ' The template is read from this fixed path. CopyDatabase uses the same path.
        If FileExists("n:\appl\ExcelToStars\empty.mdb") Then
        Else
            'Should not happen
            CanTransportToStars = "database empty.mdb does not exist in folder n:\appl\ExcelToStars\empty.mdb"
            Exit Function
        End If


        If TxtNewDB.Text = "" Then
            CanTransportToStars = "no name for new database is entered."
            Exit Function
        End If

        ' The old database is deleted here, during the checks. This matters because File.Copy in
        ' CopyDatabase does not overwrite and would fail on an existing target.
        If FileExists(TxtAccess.Text & "\" & TxtNewDB.Text) Then
            If _
                MessageBox.Show( _
                    "A database named " & TxtNewDB.Text & " already exists. Delete this database and make a new one?", _
                    "Database already exists", MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
                    MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

                'Delete database again; it can't be deleted while it is still open in Access
                Try
                    File.Delete(TxtAccess.Text & "\" & TxtNewDB.Text)
                Catch exc As Exception
                    CanTransportToStars = "database " & TxtNewDB.Text & " can't be deleted: " & exc.Message
                    Exit Function
                End Try

            Else
                CanTransportToStars = "a database named " & TxtNewDB.Text & " already exists."
                Exit Function
            End If

        End If

        ' An empty string means every check passed. Otherwise the first failing check gives the
        ' reason.
        CanTransportToStars = ""

    End Function

    Public Function FileExists(ByVal FileFullPath As String) As Boolean
        Dim fi As New FileInfo(FileFullPath)
        Return (fi.Exists)
    End Function
    Public Function FolderExists(ByVal FolderPath As String) As Boolean
        Dim di As New DirectoryInfo(FolderPath)
        Return (di.Exists)
    End Function

    Public Function CopyDatabase() As String
        Try
            ' The target is the same folder and name that FillDatabase and CreateTable later open,
            ' so all three must build the path the same way.
            File.Copy("n:\appl\ExcelToStars\empty.mdb", TxtAccess.Text & "\" & TxtNewDB.Text)
        Catch exc As Exception
            Return (exc.Message)
        End Try

        Return ("")
    End Function

    Private Sub TxtNewDB_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TxtNewDB.Validating

        Dim fInfo As DirectoryInfo

        If TxtNewDB.Text = "" Then
            Exit Sub
        End If

        fInfo = New DirectoryInfo(TxtNewDB.Text)

        Dim sExt As String
        sExt = fInfo.Extension

        ' A name without an extension gets one added, so "stars" becomes "stars.mdb".
        If sExt = "" Then
            TxtNewDB.Text = TxtNewDB.Text & ".mdb"
        ElseIf sExt = ".mdb" Then
            'All right
        Else
            ' Every occurrence of the extension text is replaced, so "data.xls" becomes
            ' "data.mdb".
            TxtNewDB.Text = Replace(TxtNewDB.Text, fInfo.Extension, ".mdb")
        End If

    End Sub


    Private Function GetSheetName(ByVal ASpreadSheet As String) As String

        Dim strConn As String
        Dim myWorksheet As String

        strConn = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ASpreadSheet & _
                  ";Extended Properties=""Excel 8.0;HDR=Yes;"""

        Using conn As New OleDbConnection(strConn)
            conn.Open()

            ' Get the schema of the Workbook
            Dim dt As System.Data.DataTable = _
               conn.GetOleDbSchemaTable( _
               OleDbSchemaGuid.Tables, Nothing)

            ' Use the first Worksheet in the Workbook
            myWorksheet = CStr(dt.Rows(0)("TABLE_NAME"))

        End Using

        ' This is the first table in the Jet schema list, in the form Jet gives it, such as
        ' "Sheet1$". It is used inside brackets in both SQL statements.
        GetSheetName = myWorksheet

    End Function

    Private Function CreateTable(ByVal ATableName As String, ByVal ASpreadSheet As String, ByVal ASheetName As String) As Boolean

        Dim fResult As Boolean = True

        Dim strConn As String
        Dim AcConn As OleDbConnection

        Dim sSQL As String
        Dim sFieldType As String

        strConn = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ASpreadSheet & _
                  ";Extended Properties=""Excel 8.0;HDR=Yes;"""

        Using ExConn As New OleDbConnection(strConn)
            ' The statement is built up column by column. For example, a Double column A and a text
            ' column B give "CREATE TABLE sample([A] DOUBLE, [B] TEXT, ", and the last two
            ' characters are then cut and ")" is added.
            sSQL = "CREATE TABLE " & ATableName & "("

            Dim da As New OleDbDataAdapter( _
                        "select * from [" & ASheetName & "]", ExConn)

            Dim ds As System.Data.DataSet = New System.Data.DataSet

            ' Fill opens and closes ExConn itself and reads the whole sheet, although only the
            ' column definitions are used.
            da.Fill(ds)

            For Each col As System.Data.DataColumn In ds.Tables(0).Columns
                ' The brackets let a column name hold spaces, punctuation or a reserved word.
                sSQL = sSQL & "[" & col.ColumnName & "]"
                Dim dtype As String = col.DataType.FullName

                sFieldType = "TEXT"
                If dtype = "System.Double" Then sFieldType = "DOUBLE"
                If dtype = "System.DateTime" Then sFieldType = "DATETIME"
                If dtype = "System.Boolean" Then sFieldType = "BIT"

                ' MaxLength is -1 when the provider reports no length, so no size is written.
                ' Only a text column takes a size: one with MaxLength 255 gets "TEXT(255)".
                If col.MaxLength = -1 Or sFieldType <> "TEXT" Then
                    sSQL = sSQL & " " & sFieldType & ", "
                Else
                    sSQL = sSQL & " " & sFieldType & "(" & col.MaxLength & "), "
                End If
            Next
            'Remove last comma, add ")"
            sSQL = sSQL.Substring(0, sSQL.Length - 2) & ")"
        End Using

        AcConn = New OleDbConnection

        AcConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data " & _
                                  "Source=" & TxtAccess.Text & "\" & TxtNewDB.Text

        Using AcConn
            AcConn.Open()

            Dim AcCmd As New OleDbCommand(sSQL, AcConn)

            Try
                AcCmd.ExecuteNonQuery()
            Catch exc As Exception
                fResult = False
                TxtError.Text = "Failed to create table " & ATableName & " reason: " & exc.Message()
            End Try
        End Using

        CreateTable = fResult

    End Function
End Class
