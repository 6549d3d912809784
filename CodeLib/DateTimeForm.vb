Partial Public Class DateTimeForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub frmDateTime_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A single timestamp is used, so every sample shows the same instant.
        Dim dtNow As Date = Now
        With Me.ListBox1.Items
            .Add(dtNow.ToString("d"))   ' d = short date format
            .Add(dtNow.ToString("D"))   ' D = long date format
            .Add(dtNow.ToString("f"))     ' f = full date and short time
            .Add(dtNow.ToString("F"))     ' F = full date and long time
            .Add(dtNow.ToString("g"))     ' g = general date and short time
            .Add(dtNow.ToString("G"))     ' G = general date and long time
            .Add(dtNow.ToString("m"))     ' m = month and day format
            ' The r, s and u patterns are fixed; the others follow the current culture.
            .Add(dtNow.ToString("r"))   ' r = RFC1123 date and time format
            .Add(dtNow.ToString("s"))   ' s = sortable date and time format
            .Add(dtNow.ToString("t"))   ' t = short time format
            .Add(dtNow.ToString("T"))   ' T = long time format
            .Add(dtNow.ToString("u"))   ' u = universal sortable date and time format
            .Add(dtNow.ToString("U"))   ' U = universal full date and time format
            .Add(dtNow.ToString("y"))     ' y = Year and Month format
        End With
        ' The first entry is preselected so that OK always returns a selection.
        Me.ListBox1.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Double-clicking an entry accepts it the same way as OK.
    ''' </summary>
    Private Sub ListBox1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
