' The program's own controls and helpers (NotesTextBox, PictureBoxEx, FontConverter).
Public Class ControlsTests

    ''' <summary>
    ''' Tests the program's controls and helpers. NotesTextBox formatting must survive a GetXhtml to
    ''' Xhtml round trip, and FormatRange must split text into whole-line pages. PictureBoxEx layout
    ''' modes are checked by the bounds of their child picture, and FontConverter.StringToFont must
    ''' read back the text of Font.ToString.
    ''' </summary>
    <Fact>
    Public Sub NotesKeepTextAndFormattingThroughXhtml()
        Dim source As New NotesTextBox
        source.Text = "Hello World"
        source.Select(0, 5)
        source.Bold()
        source.Italic()
        source.Select(6, 5)
        source.Underline()
        source.SetSelectionFontSize(14)

        Dim target As New NotesTextBox
        target.Xhtml = source.GetXhtml()

        Assert.Equal("Hello World", target.Text)
        target.Select(0, 5)
        Assert.Equal(FontStyle.Bold Or FontStyle.Italic, target.SelectionFont.Style)
        ' The first word was never resized, so it keeps the control's own font size. Only
        ' characters 6 to 10 were set to 14 points.
        Assert.Equal(source.Font.SizeInPoints, target.SelectionFont.SizeInPoints)
        target.Select(6, 5)
        Assert.Equal(FontStyle.Underline, target.SelectionFont.Style)
        Assert.Equal(14.0F, target.SelectionFont.SizeInPoints)
    End Sub

    <Fact>
    Public Sub FormatRangeSplitsNotesIntoPagesAtLineStartsLosingNone()
        Dim notes As New NotesTextBox
        notes.Text = String.Join(vbLf, Enumerable.Range(1, 100).Select(Function(i) "Note line " & i))
        Using page As New Bitmap(827, 1169), g As Graphics = Graphics.FromImage(page)
            Dim starts As New List(Of Integer) From {0}
            ' Stops at the end of the text, or after 20 pages so that a FormatRange that never
            ' advances cannot loop forever.
            While starts.Last() < notes.TextLength AndAlso starts.Count < 20
                ' Each page gets a 627 by 300 pixel margin box, too short for 100 lines, so the
                ' text must spread over several pages.
                Dim e As New System.Drawing.Printing.PrintPageEventArgs(g, New Rectangle(100, 100, 627, 300), New Rectangle(0, 0, 827, 1169), Nothing)
                starts.Add(notes.FormatRange(True, e, starts.Last(), notes.TextLength))
            End While
            notes.FormatRangeDone()
            ' Several pages, each one a whole number of lines, the last ending at the text's end.
            Assert.InRange(starts.Count, 4, 19)
            Assert.Equal(notes.TextLength, starts.Last())
            ' Skips the first start (0) and the last (the text's end) so only page breaks are
            ' checked. The character before each break must be a line feed.
            For Each start As Integer In starts.Skip(1).Take(starts.Count - 2)
                Assert.Equal(vbLf, notes.Text.Substring(start - 1, 1))
            Next
        End Using
    End Sub

    Private Shared Function PictureIn(ByVal panel As Panel, ByVal mode As PictureBoxEx.SizeModeEx) As PictureBoxEx
        Dim box As New PictureBoxEx
        panel.Controls.Add(box)
        box.Image = New Bitmap(600, 800)
        box.ApplySizeMode(mode)
        Return box
    End Function

    <Fact>
    Public Sub KeepRatioCentresAPortraitImageInALandscapePanel()
        Dim panel As New Panel With {.Size = New Size(400, 300)}
        Dim box As PictureBoxEx = PictureIn(panel, PictureBoxEx.SizeModeEx.KeepRatio)
        ' A 600 by 800 image in a 400 by 300 panel scales by 300/800 = 0.375 to 225 by 300. It is
        ' centred at (400 − 225) / 2 = 87.5, shown as 88.
        Assert.Equal(New Rectangle(88, 0, 225, 300), box.Controls(0).Bounds)
    End Sub

    <Fact>
    Public Sub StretchFillsThePanel()
        Dim panel As New Panel With {.Size = New Size(400, 300)}
        Dim box As PictureBoxEx = PictureIn(panel, PictureBoxEx.SizeModeEx.Stretch)
        Dim inner As PictureBox = CType(box.Controls(0), PictureBox)
        Assert.Equal(New Size(400, 300), box.Size)
        Assert.Equal(DockStyle.Fill, inner.Dock)
        Assert.Equal(PictureBoxSizeMode.StretchImage, inner.SizeMode)
    End Sub

    <Fact>
    Public Sub StringToFontReadsFontToStringText()
        ' The fractional size 10.5 and character set 1 are chosen to check that both survive the
        ' text form.
        Dim original As New Font("Courier New", 10.5F, FontStyle.Regular, GraphicsUnit.Point, CByte(1))
        Dim back As Font = CodeLib.FontConverter.StringToFont(original.ToString())
        Assert.Equal(original.Name, back.Name)
        Assert.Equal(10.5F, back.Size)
        Assert.Equal(GraphicsUnit.Point, back.Unit)
        Assert.Equal(CByte(1), back.GdiCharSet)
    End Sub

End Class
