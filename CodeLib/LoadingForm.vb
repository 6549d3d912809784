''' <summary>
''' The small window FontPickerComboBox shows while it reads the installed fonts: ProgressBar1
''' counts the fonts (one step each) and Timer1 keeps the "Loading fonts" dots moving until the
''' count is known. WaitForm has no progress bar and needs a FileStore, so it is not used here.
''' </summary>
Public Class LoadingForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents Timer1 As New System.Windows.Forms.Timer
    Friend ProgressBar1 As New ProgressBar
    Private Label1 As New Label

    Public Sub New()
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
        ControlBox = False
        ShowInTaskbar = False
        TopMost = True
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(300, 56)
        Label1.SetBounds(10, 8, 280, 18)
        Label1.Text = "Loading fonts"
        ProgressBar1.SetBounds(10, 30, 280, 16)
        ProgressBar1.Step = 1
        Timer1.Interval = 300
        Controls.Add(Label1)
        Controls.Add(ProgressBar1)
    End Sub

    Public Sub ShowLoading()
        Timer1.Enabled = True
        Show()
        Refresh()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        Label1.Text = IIf(Label1.Text.EndsWith("..."), "Loading fonts", Label1.Text & ".")
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As EventArgs)
        Timer1.Enabled = False
        MyBase.OnClosed(e)
    End Sub
End Class
