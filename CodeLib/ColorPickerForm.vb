''' <summary>
''' Magnifier shown beside the cursor during a region capture. CaptureForm puts the enlarged
''' pixels around the cursor into PictureBox1 and moves the window out of the cursor's way.
''' </summary>
Partial Public Class ColorPickerForm

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.Location = New Point(0, 0)
    End Sub

    ''' <summary>
    ''' Crosshair on the magnified pixel under the cursor.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        Dim cx As Integer = PictureBox1.ClientSize.Width \ 2
        Dim cy As Integer = PictureBox1.ClientSize.Height \ 2
        e.Graphics.DrawLine(Pens.Red, cx, 0, cx, PictureBox1.ClientSize.Height)
        e.Graphics.DrawLine(Pens.Red, 0, cy, PictureBox1.ClientSize.Width, cy)
    End Sub

End Class
