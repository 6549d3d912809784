Imports System.Data.SqlClient
Imports System.Windows.Forms

' NewTableForm creates a library: its five tables and its CodeTable row.
Public Class NewTableTests

    Private Shared Function CodeTableRows(ByVal name As String) As Integer
        Using conn = Connect("CodeLib")
            Dim cmd As New SqlCommand("SELECT COUNT(*) FROM [CodeTable] WHERE TableName = @n", conn)
            cmd.Parameters.AddWithValue("@n", name)
            Return CInt(cmd.ExecuteScalar())
        End Using
    End Function

    <Fact>
    Public Sub OkCreatesFiveTablesAndCodeTableRow()
        Dim form = StartProgram()
        Dim name = UniqueName("New")
        Dim dlg As New NewTableForm()
        dlg.Show()
        Assert.False(dlg.btnOK.Enabled)
        dlg.TextBox1.Text = name
        PressKey(dlg.TextBox1, Keys.W)
        Assert.True(dlg.btnOK.Enabled)
        ' The 64x21 OK button shows its caption: dark strokes across its middle, inside the focus frame.
        Using face As New Bitmap(dlg.btnOK.Width, dlg.btnOK.Height)
            dlg.btnOK.DrawToBitmap(face, New Rectangle(Point.Empty, face.Size))
            Assert.True(Enumerable.Range(6, face.Width - 12).Any(Function(x) face.GetPixel(x, face.Height \ 2).GetBrightness() < 0.4F))
        End Using
        dlg.btnOK.PerformClick()
        Assert.Equal(name, dlg.dbName)
        Using conn = Connect("CodeLib")
            For Each table In {"Items", "Files", "Pics", "Web", "Depend"}
                Assert.Equal(0, CInt(New SqlCommand("SELECT COUNT(*) FROM [" & table & name & "]", conn).ExecuteScalar()))
            Next
        End Using
        Assert.Equal(1, CodeTableRows(name))
        CloseProgram(form)
    End Sub

    <Fact>
    Public Sub EmptyNameIsRefused()
        Dim form = StartProgram()
        Dim dlg As New NewTableForm()
        dlg.Show()
        dlg.TextBox1.Text = "  "
        PressKey(dlg.TextBox1, Keys.Enter)
        Assert.False(dlg.btnOK.Enabled)
        Assert.Equal("", dlg.dbName)
        Assert.Equal(0, CodeTableRows(""))
        CloseProgram(form)
    End Sub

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

End Class
