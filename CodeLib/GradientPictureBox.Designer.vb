Partial Class GradientPictureBox
	Inherits System.Windows.Forms.UserControl

	Private PictureBox1 As System.Windows.Forms.PictureBox
	Private components As System.ComponentModel.Container = Nothing

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not _UpdateTimer Is Nothing Then
				_UpdateTimer.Stop()
			End If

			If Not _Graphics Is Nothing Then
				_Graphics.Dispose()
			End If
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

#Region "Windows Form Designer generated code"

	Private Sub InitializeComponent()
		Me.PictureBox1 = New System.Windows.Forms.PictureBox
		Me.SuspendLayout()
		' 
		' PictureBox1
		' 
		Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Top
		Me.PictureBox1.Location = New System.Drawing.Point(0, 40)
		Me.PictureBox1.Name = "pictureBox1"
		Me.PictureBox1.Size = New System.Drawing.Size(411, 24)
		Me.PictureBox1.TabIndex = 0
		Me.PictureBox1.TabStop = False
		' 
		' GradientPictureBox
		' 
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.PictureBox1})
		Me.Name = "PictureBoxGradient"
		Me.Size = New System.Drawing.Size(411, 64)
		Me.ResumeLayout(False)

	End Sub

#End Region

End Class
