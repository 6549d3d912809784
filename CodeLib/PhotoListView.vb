''' <summary>
''' The picture list of PhotosPane: a TooltipListView that passes drag-enter and drop on to the
''' pane as RaiseDragEnter and RaiseDragDrop.
''' </summary>
Public Class PhotoListView
    Inherits TooltipListView

    Public Event RaiseDragEnter(ByVal sender As Object, ByVal e As DragEventArgs)
    Public Event RaiseDragDrop(ByVal sender As Object, ByVal e As DragEventArgs)

    Protected Overrides Sub OnDragEnter(ByVal e As DragEventArgs)
        MyBase.OnDragEnter(e)
        RaiseEvent RaiseDragEnter(Me, e)
    End Sub

    Protected Overrides Sub OnDragDrop(ByVal e As DragEventArgs)
        MyBase.OnDragDrop(e)
        RaiseEvent RaiseDragDrop(Me, e)
    End Sub
End Class
