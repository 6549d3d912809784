' Runs a dialog where the user ticks the library items that one item depends on, in a tree whose
' node Tags hold item IDs. The constructor stores the item's ID and the caller's tree node, and
' Load adds that node to the TreeView before hooking the tree events. BeforeCheck blocks some
' nodes from being ticked, and AfterCheck keeps a running count in the status bar. Selecting a
' node loads its notes and picture from the database. OK and Cancel only set DialogResult, and the
' ticks stay on the node object the caller passed in.
Imports UtilityLibrary.CommandBars

Public Class DependencyForm

#Region " Variables "

    ''' <summary>
    ''' ID of the item being edited; BeforeCheck refuses to tick the node whose Tag equals it.
    ''' </summary>
    Private _CodeID As Integer
    ''' <summary>
    ''' Root node supplied by the caller, added to the TreeView as the same object, so tick changes
    ''' made here remain visible to the caller after the form closes.
    ''' </summary>
    Private _tnCode As TreeNode

    ''' <summary>
    ''' Created in Load, then placed as a band of the rebar docked at the top.
    ''' </summary>
    Dim toolbar As ToolBarEx = Nothing
    Dim rebar As New ReBar

#End Region

#Region " Constructors "

    Public Sub New(ByVal _CodeID As Integer, ByVal _tnNew As TreeNode)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me._CodeID = _CodeID
        _tnCode = _tnNew

        ' Load is hooked here by hand rather than with a Handles clause.
        AddHandler Me.Load, AddressOf frmDependency_Load

    End Sub

#End Region

#Region " Form Events " 'frmDependency

    ''' <summary>
    ''' Shows the copied library tree with the current dependencies already checked, builds the
    ''' toolbar (OK, Cancel, expand/collapse, select/deselect all) and wires the tree events.
    ''' </summary>
    Private Sub frmDependency_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        toolbar = New ToolBarEx()
        toolbar.Name = "toolbar"
        AddToolItem(AddressOf Button1_Click, "tbbOK", "OK")
        AddToolItem(AddressOf Button2_Click, "tbbCancel", "Cancel")
        AddToolItem(AddressOf btnExpandAll_Click, "tbbExpandAll", "Expand all")
        AddToolItem(AddressOf btnCollapseAll_Click, "tbbCollapseAll", "Collapse all")
        AddToolItem(AddressOf btnSelectAll_Click, "tbbSelectAll", "Select all")
        AddToolItem(AddressOf btnDeselectAll_Click, "tbbDeselectAll", "Deselect all")
        rebar.Bands.Add(toolbar)
        rebar.Dock = DockStyle.Top
        Me.Controls.Add(rebar)

        ' The nodes arrive checked already, so the check handlers are attached afterwards.
        tvDependencies.Nodes.Add(_tnCode)
        ' Opens the root and, if present, its first child so the first level of items is visible.
        _tnCode.Expand()
        If _tnCode.Nodes.Count > 0 Then _tnCode.Nodes(0).Expand()
        AddHandler tvDependencies.AfterSelect, AddressOf tvDependencies_AfterSelect
        AddHandler tvDependencies.AfterExpand, AddressOf tvDependencies_AfterExpand
        AddHandler tvDependencies.AfterCollapse, AddressOf tvDependencies_AfterCollapse
        AddHandler tvDependencies.BeforeCheck, AddressOf tvDependencies_BeforeCheck
        AddHandler tvDependencies.AfterCheck, AddressOf tvDependencies_AfterCheck
        ' Shows checked / (all descendants of the root minus two), e.g. a root with one child
        ' holding five items gives 6 - 2 = 4. Ticks already present on arrival are not counted, so
        ' the figure starts from whatever _checkedCount holds.
        StatusBarPanel1.Text = _checkedCount.ToString + " / " + (_tnCode.GetNodeCount(True) - 2).ToString
    End Sub

    Private Sub AddToolItem(ByVal handler As EventHandler, ByVal tag As String, ByVal caption As String)
        ' MainForm builds the push button and wires the click handler, passing the tag and
        ' caption.
        Dim item As ToolBarItem = MainForm.CreateToolBarItem(New ToolBarItem(), ToolBarItemStyle.PushButton, handler, tag, caption)
        item.Text = caption
        toolbar.Items.Add(item)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnExpandAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.tvDependencies.ExpandAll()
    End Sub

    Private Sub btnCollapseAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Collapses only the first child of the root's first child, so both must exist or Nodes(0)
        ' throws.
        Me.tvDependencies.Nodes(0).Nodes(0).Collapse()
    End Sub

    Private Sub btnSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Zeroes the count, so AfterCheck rebuilds it as NodeCheck ticks each node that
        ' BeforeCheck lets through.
        Me._checkedCount -= Me._checkedCount
        Me.NodeCheck(Me._tnCode.Nodes(0), True)
    End Sub

    Private Sub btnDeselectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.NodeCheck(Me._tnCode.Nodes(0), False)
        ' Unticking fires AfterCheck decrements, and nodes that BeforeCheck cancels never fire it,
        ' so the count is forced to zero afterwards and the status text refreshed.
        Me._checkedCount = 0
        Me.StatusBarPanel1.Text = Me._checkedCount.ToString + " / " + (Me._tnCode.GetNodeCount(True) - 2).ToString
    End Sub

    ''' <summary>
    ''' Walks the sibling chain from tn through NextNode and recurses into each sibling's first
    ''' child, so it covers every node under those siblings. Each assignment goes through
    ''' BeforeCheck and AfterCheck.
    ''' </summary>
    Private Function NodeCheck(ByVal tn As TreeNode, ByVal blChecked As Boolean) As Boolean
        Do While tn IsNot Nothing
            tn.Checked = blChecked
            If tn.Nodes IsNot Nothing Then
                If tn.Nodes.Count > 0 Then
                    Me.NodeCheck(tn.Nodes(0), blChecked)
                End If
            End If
            tn = tn.NextNode
        Loop
    End Function

#End Region

#Region " Dependency Events "

    Private Sub tvDependencies_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        Me.rtbNotesText.Text = ""
        Me.rtbNotesText.Invalidate()
        Me.PictureBox1.Image = Nothing

        Dim tn As TreeNode = Me.tvDependencies.SelectedNode

        Dim ssql As String
        ' The table names carry the configured prefix. The LEFT OUTER JOIN still returns the notes
        ' when the item has no picture row, and only the first row read is shown.
        ssql = "SELECT a.NotesText, b.Description, b.[FILE] FROM [Items" & LibraryConfig.ConnectionPrefix & _
               "] a LEFT OUTER JOIN [Pics" & LibraryConfig.ConnectionPrefix & _
               "] b ON a.ID = b.CodeID WHERE a.ID = @ID"

        LibraryConfig.Command = New SqlClient.SqlCommand(ssql, LibraryConfig.Connection)
        ' An untagged node converts to 0 here.
        LibraryConfig.Command.Parameters.AddWithValue("@ID", CInt(tn.Tag))
        LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader(CommandBehavior.SingleResult)
        If LibraryConfig.Reader.Read Then
            Me.rtbNotesText.Text = LibraryConfig.Reader("NotesText").ToString
            Try
                ' With no picture, FILE is DBNull and the Byte() cast throws. The empty Catch
                ' swallows that, leaving the picture box cleared.
                MainForm.SetImageFromBytes(Me.PictureBox1, CType(LibraryConfig.Reader("FILE"), Byte()), LibraryConfig.Reader("Description").ToString, PictureBoxEx.SizeModeEx.KeepRatio)
            Catch ex As Exception
            End Try
        End If

        ' The reader lives on the shared LibraryConfig object, so it is closed to free the
        ' connection for the next command.
        If LibraryConfig.Reader IsNot Nothing Then LibraryConfig.Reader.Close()

        Me.StatusBarPanel2.Text = Me.tvDependencies.SelectedNode.FullPath

    End Sub

    ''' <summary>
    ''' Untagged nodes use image 14, and Tag 0 nodes switch to image 1 when opened. Other nodes get
    ''' 5/6 when they have no children, else 2/3.
    ''' </summary>
    Private Sub tvDependencies_AfterExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        If e.Node.Tag Is Nothing Then
            e.Node.ImageIndex = 14
            e.Node.SelectedImageIndex = 14
        Else
            If CInt(e.Node.Tag) = 0 Then
                e.Node.ImageIndex = 1
                e.Node.SelectedImageIndex = 1
            Else
                If e.Node.LastNode Is Nothing Then
                    e.Node.ImageIndex = 5
                    e.Node.SelectedImageIndex = 6
                Else
                    e.Node.ImageIndex = 2
                    e.Node.SelectedImageIndex = 3
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Matches AfterExpand except that Tag 0 nodes return to image 0.
    ''' </summary>
    Private Sub tvDependencies_AfterCollapse(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        If e.Node.Tag Is Nothing Then
            e.Node.ImageIndex = 14
            e.Node.SelectedImageIndex = 14
        Else
            If CInt(e.Node.Tag) = 0 Then
                e.Node.ImageIndex = 0
                e.Node.SelectedImageIndex = 0
            Else
                If e.Node.LastNode Is Nothing Then
                    e.Node.ImageIndex = 5
                    e.Node.SelectedImageIndex = 6
                Else
                    e.Node.ImageIndex = 2
                    e.Node.SelectedImageIndex = 3
                End If
            End If
        End If
    End Sub

    Private Sub tvDependencies_BeforeCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs)
        Dim tnKid As TreeNode = e.Node

        ' Untagged nodes, Tag 0 nodes and the edited item's own node cannot change their tick, and
        ' a cancelled change fires no AfterCheck.
        If tnKid.Tag Is Nothing OrElse CInt(e.Node.Tag) = Me._CodeID OrElse CInt(e.Node.Tag) = 0 Then
            e.Cancel = True
        End If

    End Sub

    Private Sub tvDependencies_AfterCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        If e.Node.Checked Then
            Me._checkedCount += 1
        Else
            Me._checkedCount -= 1
        End If

        ' Same figure as in Load: checked count over the root's descendant count minus two.
        Me.StatusBarPanel1.Text = Me._checkedCount.ToString + " / " + (Me._tnCode.GetNodeCount(True) - 2).ToString

    End Sub

    ''' <summary>
    ''' Public, so a caller can set it before the form is shown. It is otherwise changed only by the
    ''' check handlers and the select/deselect buttons.
    ''' </summary>
    Public _checkedCount As Integer

#End Region


End Class
