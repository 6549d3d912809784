Partial Public Class ExportDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cbNotes As System.Windows.Forms.CheckBox
    Friend WithEvents cbCode As System.Windows.Forms.CheckBox
    Friend WithEvents cbPic As System.Windows.Forms.CheckBox
    Friend WithEvents cbFile As System.Windows.Forms.CheckBox
    Friend WithEvents cbWeb As System.Windows.Forms.CheckBox
    Friend WithEvents cbDependencies As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents rbXML As System.Windows.Forms.RadioButton
    Friend WithEvents rbHTML As System.Windows.Forms.RadioButton
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtPath = New System.Windows.Forms.TextBox
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cbNotes = New System.Windows.Forms.CheckBox
        Me.cbCode = New System.Windows.Forms.CheckBox
        Me.cbPic = New System.Windows.Forms.CheckBox
        Me.cbFile = New System.Windows.Forms.CheckBox
        Me.cbWeb = New System.Windows.Forms.CheckBox
        Me.cbDependencies = New System.Windows.Forms.CheckBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.rbXML = New System.Windows.Forms.RadioButton
        Me.rbHTML = New System.Windows.Forms.RadioButton
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(10, 12)
        Me.Label1.Size = New System.Drawing.Size(80, 16)
        Me.Label1.Text = "Export &to:"
        Me.Label1.Name = "Label1"
        '
        'txtPath
        '
        Me.txtPath.Location = New System.Drawing.Point(10, 30)
        Me.txtPath.Size = New System.Drawing.Size(300, 21)
        Me.txtPath.TabIndex = 0
        Me.txtPath.Name = "txtPath"
        '
        'btnBrowse
        '
        Me.btnBrowse.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnBrowse.Location = New System.Drawing.Point(316, 29)
        Me.btnBrowse.Size = New System.Drawing.Size(28, 22)
        Me.btnBrowse.TabIndex = 1
        Me.btnBrowse.Text = "..."
        Me.btnBrowse.Name = "btnBrowse"
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(10, 60)
        Me.GroupBox1.Size = New System.Drawing.Size(334, 96)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.Text = "Include"
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Controls.Add(Me.cbNotes)
        Me.GroupBox1.Controls.Add(Me.cbCode)
        Me.GroupBox1.Controls.Add(Me.cbPic)
        Me.GroupBox1.Controls.Add(Me.cbFile)
        Me.GroupBox1.Controls.Add(Me.cbWeb)
        Me.GroupBox1.Controls.Add(Me.cbDependencies)
        '
        'cbNotes
        '
        Me.cbNotes.Checked = True
        Me.cbNotes.Location = New System.Drawing.Point(12, 20)
        Me.cbNotes.Size = New System.Drawing.Size(120, 20)
        Me.cbNotes.TabIndex = 0
        Me.cbNotes.Text = "&Notes and code"
        Me.cbNotes.Name = "cbNotes"
        '
        'cbCode
        '
        Me.cbCode.Checked = True
        Me.cbCode.Location = New System.Drawing.Point(170, 20)
        Me.cbCode.Size = New System.Drawing.Size(120, 20)
        Me.cbCode.TabIndex = 1
        Me.cbCode.Text = "Code &view"
        Me.cbCode.Name = "cbCode"
        '
        'cbPic
        '
        Me.cbPic.Checked = True
        Me.cbPic.Location = New System.Drawing.Point(12, 44)
        Me.cbPic.Size = New System.Drawing.Size(120, 20)
        Me.cbPic.TabIndex = 2
        Me.cbPic.Text = "&Pictures"
        Me.cbPic.Name = "cbPic"
        '
        'cbFile
        '
        Me.cbFile.Checked = True
        Me.cbFile.Location = New System.Drawing.Point(170, 44)
        Me.cbFile.Size = New System.Drawing.Size(120, 20)
        Me.cbFile.TabIndex = 3
        Me.cbFile.Text = "&Files"
        Me.cbFile.Name = "cbFile"
        '
        'cbWeb
        '
        Me.cbWeb.Checked = True
        Me.cbWeb.Location = New System.Drawing.Point(12, 68)
        Me.cbWeb.Size = New System.Drawing.Size(120, 20)
        Me.cbWeb.TabIndex = 4
        Me.cbWeb.Text = "&Web page"
        Me.cbWeb.Name = "cbWeb"
        '
        'cbDependencies
        '
        Me.cbDependencies.Checked = True
        Me.cbDependencies.Location = New System.Drawing.Point(170, 68)
        Me.cbDependencies.Size = New System.Drawing.Size(120, 20)
        Me.cbDependencies.TabIndex = 5
        Me.cbDependencies.Text = "&Dependencies"
        Me.cbDependencies.Name = "cbDependencies"
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(10, 162)
        Me.GroupBox2.Size = New System.Drawing.Size(334, 48)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.Text = "Format"
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Controls.Add(Me.rbXML)
        Me.GroupBox2.Controls.Add(Me.rbHTML)
        '
        'rbXML
        '
        Me.rbXML.Checked = True
        Me.rbXML.Location = New System.Drawing.Point(12, 20)
        Me.rbXML.Size = New System.Drawing.Size(140, 20)
        Me.rbXML.TabIndex = 0
        Me.rbXML.Text = "&XML file"
        Me.rbXML.Name = "rbXML"
        '
        'rbHTML
        '
        Me.rbHTML.Location = New System.Drawing.Point(170, 20)
        Me.rbHTML.Size = New System.Drawing.Size(140, 20)
        Me.rbHTML.TabIndex = 1
        Me.rbHTML.Text = "&HTML page"
        Me.rbHTML.Name = "rbHTML"
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(188, 220)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        Me.btnOK.Name = "btnOK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(269, 220)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.Name = "btnCancel"
        '
        'FolderBrowserDialog1
        '
        '
        'ExportDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(354, 252)
        Me.Text = "Export"
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.txtPath)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ExportDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)

    End Sub

End Class
