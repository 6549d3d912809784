<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TranslateForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents btnOK As UtilityLibrary.WinControls.ButtonEx
    Friend WithEvents rtbDescription As System.Windows.Forms.RichTextBox
    Friend WithEvents rtbSource As System.Windows.Forms.RichTextBox
    Friend WithEvents Button1 As UtilityLibrary.WinControls.ButtonEx
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnOK = New UtilityLibrary.WinControls.ButtonEx
        Me.rtbDescription = New System.Windows.Forms.RichTextBox
        Me.rtbSource = New System.Windows.Forms.RichTextBox
        Me.Button1 = New UtilityLibrary.WinControls.ButtonEx
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ComboBox2 = New System.Windows.Forms.ComboBox
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnOK.Location = New System.Drawing.Point(8, 4)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 21)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "Convert It!"
        '
        'rtbDescription
        '
        Me.rtbDescription.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(233, Byte), CType(233, Byte))
        Me.rtbDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbDescription.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbDescription.Location = New System.Drawing.Point(0, 168)
        Me.rtbDescription.Name = "rtbDescription"
        Me.rtbDescription.ReadOnly = True
        Me.rtbDescription.Size = New System.Drawing.Size(694, 208)
        Me.rtbDescription.TabIndex = 2
        Me.rtbDescription.Text = ""
        '
        'rtbSource
        '
        Me.rtbSource.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(233, Byte))
        Me.rtbSource.Dock = System.Windows.Forms.DockStyle.Top
        Me.rtbSource.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbSource.Location = New System.Drawing.Point(0, 0)
        Me.rtbSource.Name = "rtbSource"
        Me.rtbSource.Size = New System.Drawing.Size(694, 140)
        Me.rtbSource.TabIndex = 1
        Me.rtbSource.Text = ""
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button1.Location = New System.Drawing.Point(96, 4)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 21)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Clear"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ComboBox2)
        Me.Panel1.Controls.Add(Me.ComboBox1)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.btnOK)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 140)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(694, 28)
        Me.Panel1.TabIndex = 6
        '
        'ComboBox2
        '
        Me.ComboBox2.Location = New System.Drawing.Point(488, 4)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(200, 21)
        Me.ComboBox2.TabIndex = 7
        Me.ComboBox2.Visible = False
        '
        'ComboBox1
        '
        Me.ComboBox1.Location = New System.Drawing.Point(184, 4)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(296, 21)
        Me.ComboBox1.TabIndex = 6
        '
        'frmTranslate
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(694, 376)
        Me.Controls.Add(Me.rtbDescription)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.rtbSource)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTranslate"
        Me.Opacity = 0.94
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Code Library for Web Service"
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
