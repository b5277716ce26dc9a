<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExcelToStars
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExcelToStars))
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.TxtExcelLand = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.TxtAccess = New System.Windows.Forms.TextBox
        Me.BtnChooseExcel = New System.Windows.Forms.Button
        Me.BtnChooseAccess = New System.Windows.Forms.Button
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.BtnTransport = New System.Windows.Forms.Button
        Me.TxtExcelBin = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.BtnChooseExcelBIN = New System.Windows.Forms.Button
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.TxtNewDB = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.TxtError = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'TxtExcelLand
        '
        Me.TxtExcelLand.Location = New System.Drawing.Point(12, 25)
        Me.TxtExcelLand.Name = "TxtExcelLand"
        Me.TxtExcelLand.Size = New System.Drawing.Size(369, 20)
        Me.TxtExcelLand.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Green
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(141, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Excel file for population"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Green
        Me.Label2.Location = New System.Drawing.Point(12, 99)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(102, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Your Stars folder"
        '
        'TxtAccess
        '
        Me.TxtAccess.Location = New System.Drawing.Point(12, 115)
        Me.TxtAccess.Name = "TxtAccess"
        Me.TxtAccess.Size = New System.Drawing.Size(369, 20)
        Me.TxtAccess.TabIndex = 3
        '
        'BtnChooseExcel
        '
        Me.BtnChooseExcel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnChooseExcel.ForeColor = System.Drawing.Color.Green
        Me.BtnChooseExcel.Location = New System.Drawing.Point(387, 25)
        Me.BtnChooseExcel.Name = "BtnChooseExcel"
        Me.BtnChooseExcel.Size = New System.Drawing.Size(75, 23)
        Me.BtnChooseExcel.TabIndex = 4
        Me.BtnChooseExcel.Text = "Choose"
        Me.BtnChooseExcel.UseVisualStyleBackColor = True
        '
        'BtnChooseAccess
        '
        Me.BtnChooseAccess.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnChooseAccess.ForeColor = System.Drawing.Color.Green
        Me.BtnChooseAccess.Location = New System.Drawing.Point(387, 115)
        Me.BtnChooseAccess.Name = "BtnChooseAccess"
        Me.BtnChooseAccess.Size = New System.Drawing.Size(75, 23)
        Me.BtnChooseAccess.TabIndex = 5
        Me.BtnChooseAccess.Text = "Choose"
        Me.BtnChooseAccess.UseVisualStyleBackColor = True
        '
        'BtnCancel
        '
        Me.BtnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnCancel.ForeColor = System.Drawing.Color.Green
        Me.BtnCancel.Location = New System.Drawing.Point(387, 252)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(75, 23)
        Me.BtnCancel.TabIndex = 6
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'BtnTransport
        '
        Me.BtnTransport.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnTransport.ForeColor = System.Drawing.Color.Green
        Me.BtnTransport.Location = New System.Drawing.Point(291, 252)
        Me.BtnTransport.Name = "BtnTransport"
        Me.BtnTransport.Size = New System.Drawing.Size(90, 23)
        Me.BtnTransport.TabIndex = 7
        Me.BtnTransport.Text = "Excel -> Stars"
        Me.BtnTransport.UseVisualStyleBackColor = True
        '
        'TxtExcelBin
        '
        Me.TxtExcelBin.Location = New System.Drawing.Point(12, 70)
        Me.TxtExcelBin.Name = "TxtExcelBin"
        Me.TxtExcelBin.Size = New System.Drawing.Size(369, 20)
        Me.TxtExcelBin.TabIndex = 8
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Green
        Me.Label3.Location = New System.Drawing.Point(12, 54)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(121, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Excel file for sample"
        '
        'BtnChooseExcelBIN
        '
        Me.BtnChooseExcelBIN.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnChooseExcelBIN.ForeColor = System.Drawing.Color.Green
        Me.BtnChooseExcelBIN.Location = New System.Drawing.Point(387, 70)
        Me.BtnChooseExcelBIN.Name = "BtnChooseExcelBIN"
        Me.BtnChooseExcelBIN.Size = New System.Drawing.Size(75, 23)
        Me.BtnChooseExcelBIN.TabIndex = 10
        Me.BtnChooseExcelBIN.Text = "Choose"
        Me.BtnChooseExcelBIN.UseVisualStyleBackColor = True
        '
        'TxtNewDB
        '
        Me.TxtNewDB.Location = New System.Drawing.Point(12, 160)
        Me.TxtNewDB.Name = "TxtNewDB"
        Me.TxtNewDB.Size = New System.Drawing.Size(369, 20)
        Me.TxtNewDB.TabIndex = 12
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Green
        Me.Label4.Location = New System.Drawing.Point(12, 144)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(170, 13)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "Name of new Stars database"
        '
        'TxtError
        '
        Me.TxtError.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.TxtError.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TxtError.ForeColor = System.Drawing.Color.Red
        Me.TxtError.Location = New System.Drawing.Point(12, 191)
        Me.TxtError.Multiline = True
        Me.TxtError.Name = "TxtError"
        Me.TxtError.Size = New System.Drawing.Size(369, 52)
        Me.TxtError.TabIndex = 14
        '
        'ExcelToStars
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(474, 287)
        Me.Controls.Add(Me.TxtError)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxtNewDB)
        Me.Controls.Add(Me.BtnChooseExcelBIN)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtExcelBin)
        Me.Controls.Add(Me.BtnTransport)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnChooseAccess)
        Me.Controls.Add(Me.BtnChooseExcel)
        Me.Controls.Add(Me.TxtAccess)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxtExcelLand)
        Me.DoubleBuffered = True
        Me.Name = "ExcelToStars"
        Me.Text = "ExcelToStars"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents TxtExcelLand As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtAccess As System.Windows.Forms.TextBox
    Friend WithEvents BtnChooseExcel As System.Windows.Forms.Button
    Friend WithEvents BtnChooseAccess As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents BtnTransport As System.Windows.Forms.Button
    Friend WithEvents TxtExcelBin As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents BtnChooseExcelBIN As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents TxtNewDB As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtError As System.Windows.Forms.TextBox

End Class
