''' <summary>
''' A user control that wraps a list view and a picture box and re-raises the list view's keyboard,
''' label-edit, mouse double-click and drag events as its own, so a host form subscribes to the pane
''' rather than to its inner controls. The current item position is kept in itemIndex, which is
''' updated on key release when exactly one item is selected and clamped into the list's range
''' whenever it is read. Dragging an item starts a move-only drag from the pane itself.
''' </summary>
Public Class PhotosPane

    ''' <summary>
    ''' Shadows hides the inherited events of the same name, so a handler attached to the pane's
    ''' KeyDown, KeyUp, Click, DragDrop or DragEnter receives the list view's forwarded events.
    ''' </summary>
    Public Shadows Event KeyDown As KeyDownHandler
    Public Shadows Event KeyUp As KeyUpHandler
    Public Event ItemMouseClick As MouseHandler
    Public Event AfterLabelEdit As AfterLabelEditHandler
    Public Event BeforeLabelEdit As BeforeLabelEditHandler
    Public Event SelectionChanged As SelectionChangedHandler
    Public Shadows Event DragDrop As DragDropHandler
    Public Shadows Event DragEnter As DragEnterHandler

    Public Shadows Event Click As ClickHandler


    ''' <summary>
    ''' Reading clamps the stored value into the list's range and writes the clamped value back,
    ''' e.g. 9 with five items becomes 4; with no items the second check runs after the first, so
    ''' the result is -1. Writing stores any value unchecked.
    ''' </summary>
    Property itemIndex() As Integer
        Get
            If _itemIndex < 0 Then _itemIndex = 0
            If _itemIndex > listView.Items.Count - 1 Then _itemIndex = listView.Items.Count - 1
            Return _itemIndex
        End Get
        Set(ByVal value As Integer)
            _itemIndex = value
        End Set
    End Property

    Private _itemIndex As Integer

    Public Sub Clear()

        ' Resetting the index before the items are removed means a later read clamps 0 against an
        ' empty list and returns -1.
        itemIndex = 0
        listView.Items.Clear()
        PictureBox1.Image = Nothing
    End Sub

    Private Sub ListView1_Activate(ByVal sender As Object, ByVal e As System.EventArgs)
        If listView.SelectedItems.Count = 1 Then
            itemIndex = listView.SelectedItems(0).Index
            RaiseEvent SelectionChanged(sender, e)
        End If
    End Sub

    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If listView.SelectedItems.Count = 1 Then
            RaiseEvent Click(sender, e)
        End If
    End Sub

    Private Sub listView_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles listView.KeyUp
        ' The index moves only for a single selection; with none or several selected the previous
        ' position is kept, but the key event is still forwarded below.
        If listView.SelectedItems.Count = 1 Then
            itemIndex = listView.SelectedItems(0).Index
        End If
        RaiseEvent KeyUp(sender, e)
    End Sub

    Private Sub listView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles listView.KeyDown
        RaiseEvent KeyDown(sender, e)
    End Sub

    ''' <summary>
    ''' A double-click is forwarded under the ItemMouseClick name with the original mouse arguments.
    ''' </summary>
    Private Sub listView_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles listView.MouseDoubleClick
        RaiseEvent ItemMouseClick(sender, e)
    End Sub

    Private Sub listView_BeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles listView.BeforeLabelEdit
        RaiseEvent BeforeLabelEdit(sender, e)
    End Sub

    Private Sub listView_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles listView.AfterLabelEdit
        RaiseEvent AfterLabelEdit(sender, e)
    End Sub

    ''' <summary>
    ''' The list view supplies its own RaiseDragEnter and RaiseDragDrop events, which are passed on
    ''' unchanged with the list view as sender.
    ''' </summary>
    Private Sub listView_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles listView.RaiseDragEnter
        RaiseEvent DragEnter(sender, e)
    End Sub

    Private Sub listView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles listView.RaiseDragDrop
        RaiseEvent DragDrop(sender, e)
    End Sub

    Private Sub listView_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles listView.ItemDrag
        ' The dragged item itself is the drag data and only the Move effect is offered, so a drop
        ' target that accepts only Copy cannot take it.
        Me.DoDragDrop(e.Item, DragDropEffects.Move)
    End Sub

    ''' <summary>
    ''' Each delegate matches the argument type of the list view event it forwards, so sender and e
    ''' reach subscribers as they were received.
    ''' </summary>
    Public Delegate Sub MouseHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub DragDropHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
    Public Delegate Sub AfterLabelEditHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs)
    Public Delegate Sub BeforeLabelEditHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs)
    Public Delegate Sub KeyDownHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Delegate Sub SelectionChangedHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub KeyUpHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Delegate Sub ClickHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub DragEnterHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
End Class
