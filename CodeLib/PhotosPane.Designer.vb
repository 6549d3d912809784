Partial Class PhotosPane
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents PictureBox1 As CodeLib.PhotoPictureBox
    Friend WithEvents listView As CodeLib.PhotoListView

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.listView = New CodeLib.PhotoListView
        Me.PictureBox1 = New CodeLib.PhotoPictureBox
        Me.SuspendLayout()
        '
        'listView
        '
        Me.listView.AllowDrop = True
        Me.listView.BackColor = System.Drawing.SystemColors.Window
        Me.listView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.listView.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.listView.Location = New System.Drawing.Point(0, 0)
        Me.listView.LabelEdit = True
        Me.listView.Name = "lvPic"
        Me.listView.Size = New System.Drawing.Size(150, 150)
        Me.listView.TabIndex = 0
        '
        'PictureBox1
        '
        Me.PictureBox1.AllowDrop = True
        Me.PictureBox1.BackColor = System.Drawing.SystemColors.Control
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.Image = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(352, 272)
        Me.PictureBox1.SizeMode = CodeLib.PhotoPictureBox.SizeModeEx.Zoom
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'PhotosPane
        '
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.listView)
        Me.Name = "PhotosPane"
        Me.ResumeLayout(False)

    End Sub

End Class
