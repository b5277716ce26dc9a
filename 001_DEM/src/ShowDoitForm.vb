' Shows the text file named as the first command-line argument in a form whose title gets the
' program version, and lets the user print it or send it through a web service. Printing runs page
' by page through the PrintPage handler, which uses the PrintedLines counter to resume where the
' last page stopped.
Imports System.Drawing.Printing
Imports System.IO

Public Class ShowDoitForm


    ''' <summary>
    ''' End stops the whole process at once, not just this form.
    ''' </summary>
    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        End
    End Sub

    Private Sub ShowDoitForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Me.Text + Mainform.DEMVersion
        Dim args() As String
        args = System.Environment.GetCommandLineArgs
        ' Expects the file path at args(1), since args(0) is the program itself; with no argument,
        ' loading the form throws.
        TextBox1.Text = File.ReadAllText(args(1))
    End Sub


    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        ' Resetting the counter lets a second print job start from the first line again.
        PrintedLines = 0
        Me.PrintDocument1.Print()
    End Sub

    'The number of lines of the file printed on earlier pages
    Private PrintedLines As Integer

    'Handles the PrintPage event for the PrintDocument control
    Private Sub PrintDocument1_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        ' Draw a file, as many lines as fit on the page
        Dim Lines As String() = TextBox1.Lines
        Using PrintFont As New Font("Arial", 10), Format As New StringFormat()
            ' E.g. a margin height of 900 and a line height of 16 give Floor(56.25) = 56 lines per
            ' page.
            Dim PageLines As Integer = CInt(Math.Floor(e.MarginBounds.Height / PrintFont.GetHeight(e.Graphics)))
            ' With 130 lines, pages take 56, 56 and then 18 lines.
            Dim Count As Integer = Math.Min(PageLines, Lines.Length - PrintedLines)
            e.Graphics.DrawString(String.Join(Environment.NewLine, Lines, PrintedLines, Count), PrintFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Top, Format)
            PrintedLines += Count
        End Using
        ' Another page is requested while lines remain; after the 18-line page of the example, 130
        ' of 130 are printed and printing stops.
        e.HasMorePages = PrintedLines < Lines.Length
    End Sub

    Private Sub TextBox2_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Leave
        If TextBox2.Text.Length > 0 Then
            ' Once shown, the button stays visible even if TextBox2 is cleared later.
            btnSendMail.Visible = True
        End If

    End Sub

    Private Sub btnSendMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSendMail.Click
        'Define the webservice used in BRIVALIO dll
        Dim useBRIVALIOnew As New Peltaro.Service1
        Try
            ' Sends TextBox2's text, the file's text followed by the program version, and a fixed
            ' description; any failure is shown to the user instead of closing the form.
            useBRIVALIOnew.SendMailByTalraLioForBRIVALIO(TextBox2.Text, TextBox1.Text + Environment.NewLine + Mainform.DEMVersion, "Doit file, error in application")
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

End Class
