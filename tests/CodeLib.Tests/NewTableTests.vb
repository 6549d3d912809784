Imports System.Data.SqlClient
Imports System.Windows.Forms

' NewTableForm asks before it replaces a library of the same name; No keeps the old one. Its buttons show their captions.
Public Class NewTableTests

    Private Shared Function CodeTableRows(ByVal name As String) As Integer
        Using conn = Connect("CodeLib")
            Dim cmd As New SqlCommand("SELECT COUNT(*) FROM [CodeTable] WHERE TableName = @n", conn)
            cmd.Parameters.AddWithValue("@n", name)
            Return CInt(cmd.ExecuteScalar())
        End Using
    End Function

    <Fact>
    Public Sub DuplicateNameIsRefused()
        Dim form = StartProgram()
        Dim name = UniqueName("Dup")
        CreateLibrary(name)
        Using conn = Connect("CodeLib")
            Call New SqlCommand("INSERT INTO [Items" & name & "] (Description, iSort, ParentID) VALUES ('kept', 1, 0)", conn).ExecuteNonQuery()
        End Using
        ' The "already exists, replace it?" question is answered No.
        Dim asked As Boolean = False
        Dim t = Answerer(Sub(f)
                             If f.GetType().FullName.Contains("MessageBox") Then asked = True : f.DialogResult = DialogResult.No
                         End Sub)
        CreateLibrary(name)
        t.Dispose()
        Assert.True(asked)
        Assert.Equal(1, CodeTableRows(name))
        Using conn = Connect("CodeLib")
            Assert.Equal("kept", New SqlCommand("SELECT Description FROM [Items" & name & "]", conn).ExecuteScalar())
        End Using
        CloseProgram(form)
    End Sub

    ' File > New Library...: the 64x21 OK button shows its caption, dark strokes across its middle
    ' inside the focus frame.
    <Fact>
    Public Sub OkButtonShowsItsCaption()
        Using dlg As New NewTableForm()
            dlg.Show()
            dlg.TextBox1.Text = "Snippets"
            PressKey(dlg.TextBox1, Keys.S)
            Using face As New Bitmap(dlg.btnOK.Width, dlg.btnOK.Height)
                dlg.btnOK.DrawToBitmap(face, New Rectangle(Point.Empty, face.Size))
                Assert.True(Enumerable.Range(6, face.Width - 12).Any(Function(x) face.GetPixel(x, face.Height \ 2).GetBrightness() < 0.4F))
            End Using
        End Using
    End Sub

End Class
