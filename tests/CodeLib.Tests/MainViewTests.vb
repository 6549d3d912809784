' The main window's toolbars, popup menus and content tabs as MainForm.InitializeMainView
' (MainForm.View.vb) builds and wires them; no database is needed for these paths.
Public Class MainViewTests
    Implements IDisposable

    Private ReadOnly form As New MainForm()

    Public Sub New()
        GetType(MainForm).GetMethod("InitializeMainView", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, Nothing)
        Dim handle As IntPtr = form.Handle
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In Application.OpenForms.OfType(Of WaitForm)().ToList()
            f.Close()
        Next
        form.Dispose()
    End Sub

    ' Clicks the toolbar item whose Tag is tag, as the user would.
    Friend Shared Sub ClickToolBarItem(ByVal form As Form, ByVal tag As String)
        For Each bar As UtilityLibrary.CommandBars.ToolBarEx In ControlsOf(form).OfType(Of UtilityLibrary.CommandBars.ToolBarEx)()
            For i As Integer = 0 To bar.Items.Count - 1
                If CStr(bar.Items(i).Tag) = tag Then
                    CType(bar, ToolStrip).Items(i).PerformClick()
                    Return
                End If
            Next
        Next
        Throw New ArgumentException("no toolbar item " & tag)
    End Sub

    Friend Shared Function ControlsOf(ByVal parent As Control) As IEnumerable(Of Control)
        Dim all As New List(Of Control)
        For Each c As Control In parent.Controls
            all.Add(c)
            all.AddRange(ControlsOf(c))
        Next
        Return all
    End Function

    ' Works the popup menu that TrackPopup shows while it waits: act gets the open menu once.
    Friend Shared Function WhenPopupOpens(ByVal act As Action(Of ContextMenuStrip)) As Timer
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               Dim strip As ContextMenuStrip = OpenPopup()
                               If strip Is Nothing Then Return
                               t.Stop()
                               act(strip)
                           End Sub
        t.Start()
        Return t
    End Function

    ' The shown context menu, found among the tool strips Mono's ToolStripManager keeps.
    Private Shared Function OpenPopup() As ContextMenuStrip
        Dim strips = CType(GetType(ToolStripManager).GetField("toolstrips", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), IEnumerable)
        For Each ref As WeakReference In strips
            Dim strip = TryCast(ref.Target, ContextMenuStrip)
            If strip IsNot Nothing AndAlso strip.Visible Then Return strip
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub APopupClosedWithNoPickLeavesMonosKeyboardToTheWindow()
        ' Recent Libraries closed with no pick, as a click outside closes it: a menu left as Mono's
        ' keyboard owner is disposed by TrackPopup, and the next click or key ends the program.
        Using WhenPopupOpens(Sub(strip) strip.Close())
            ClickToolBarItem(form, "tbbOpen")
        End Using
        Assert.Null(GetType(Application).GetProperty("KeyboardCapture", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing))
    End Sub

    <Fact>
    Public Sub SizeModePickIsCheckedWhenTheMenuCloses()
        ' ShowToolBarMenu pops the size modes; the pick's Click (PictureSizeModeClick) moves the
        ' check to it before the toolbar click returns.
        Using WhenPopupOpens(Sub(strip)
                                 strip.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = "Stretch").PerformClick()
                                 strip.Close()
                             End Sub)
            ClickToolBarItem(form, "tbbPicMode")
        End Using
        Assert.True(form._pictureSizeMenu.MenuCommands(1).Checked)
        Assert.False(form._pictureSizeMenu.MenuCommands(2).Checked)
    End Sub

    <Fact>
    Public Sub SwitchingToTheCodeTabClearsThePictureList()
        ' OnContentTabChanged reloads the pictures of no item for any tab but 4 and 5.
        form.PictureList.Items.Add("shot.png")
        Dim handle As IntPtr = form.tbContent.Handle
        form.tbContent.SelectedTab = form.tpCode
        Assert.Same(form.tpCode, form.tbContent.SelectedTab)
        Assert.Empty(form.PictureList.Items)
    End Sub

End Class
