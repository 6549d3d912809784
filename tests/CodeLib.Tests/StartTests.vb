Imports System.Windows.Forms

' The program starts from Sub Main to the main window with its libraries in the tree.
Public Class StartTests

    <Fact>
    Public Sub StartShowsLibraryInTree()
        ' A library made through the program's own NewTableForm on a first start...
        Dim first = StartProgram()
        Dim name = UniqueName("Start")
        CreateLibrary(name)
        CloseProgram(first)

        ' ...is listed under the tree's root when the program starts again as Sub Main does.
        UseTestProfile()
        Dim listed As String() = Nothing
        Dim form As New MainForm()
        Dim deadline = Date.Now.AddSeconds(60)
        Dim t = Answerer(Sub(f)
                             AnswerLoginAndMessages(f)
                         End Sub)
        Dim check As New Timer With {.Interval = 200}
        AddHandler check.Tick, Sub()
                                   If form.Visible AndAlso form.tvCodeItems.Nodes.Count > 0 AndAlso form.tvCodeItems.Nodes(0).Nodes.Count > 0 Then
                                       listed = form.tvCodeItems.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray()
                                       form.Close()
                                   ElseIf Date.Now > deadline Then
                                       form.Close()
                                   End If
                               End Sub
        check.Start()
        Application.Run(form)
        check.Dispose()
        t.Dispose()

        Assert.NotNull(listed)
        Assert.StartsWith("Code Library (", form.tvCodeItems.Nodes(0).Text)
        Assert.Contains(name, listed)
    End Sub

End Class
