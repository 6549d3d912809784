''' <summary>
''' Splitter of MainForm's picture panes and of DependencyForm. A click on the grip in its middle
''' hides ControlToHide, a click on the collapsed splitter shows it again; elsewhere it drags like a
''' plain Splitter. With ExpandParentForm the form (ParentForm, else the one the splitter is on)
''' shrinks and grows by the hidden control's size.
''' </summary>
Public Class CollapsibleSplitter
    Inherits System.Windows.Forms.Splitter

    Public Enum SplitterStyle
        Standard
    End Enum

    Private Const GripLength As Integer = 40

    Private m_ControlToHide As Control
    Private m_ExpandParentForm As Boolean
    Private m_ParentForm As Form
    Private m_VisualStyle As SplitterStyle

    Public Property ControlToHide() As Control
        Get
            Return m_ControlToHide
        End Get
        Set(ByVal Value As Control)
            m_ControlToHide = Value
        End Set
    End Property

    Public Property ExpandParentForm() As Boolean
        Get
            Return m_ExpandParentForm
        End Get
        Set(ByVal Value As Boolean)
            m_ExpandParentForm = Value
        End Set
    End Property

    Public Property ParentForm() As Form
        Get
            Return m_ParentForm
        End Get
        Set(ByVal Value As Form)
            m_ParentForm = Value
        End Set
    End Property

    Public Property VisualStyle() As SplitterStyle
        Get
            Return m_VisualStyle
        End Get
        Set(ByVal Value As SplitterStyle)
            m_VisualStyle = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Collapsed while ControlToHide is hidden, however it was hidden.
    ''' </summary>
    Public ReadOnly Property IsCollapsed() As Boolean
        Get
            Return m_ControlToHide IsNot Nothing AndAlso Not m_ControlToHide.Visible
        End Get
    End Property

    Private ReadOnly Property Vertical() As Boolean
        Get
            Return Dock = DockStyle.Left OrElse Dock = DockStyle.Right
        End Get
    End Property

    Private Function GripBounds() As Rectangle
        If Vertical Then
            Return New Rectangle(0, (Height - GripLength) \ 2, Width, GripLength)
        End If
        Return New Rectangle((Width - GripLength) \ 2, 0, GripLength, Height)
    End Function

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        If m_ControlToHide IsNot Nothing AndAlso e.Button = MouseButtons.Left AndAlso (IsCollapsed OrElse GripBounds().Contains(e.X, e.Y)) Then
            ToggleState()
        Else
            MyBase.OnMouseDown(e)
        End If
    End Sub

    Private Sub ToggleState()
        Dim collapse As Boolean = Not IsCollapsed
        Dim form As Form = m_ParentForm
        If form Is Nothing Then form = FindForm()
        If m_ExpandParentForm AndAlso form IsNot Nothing Then
            Dim delta As Integer = IIf(Vertical, m_ControlToHide.Width, m_ControlToHide.Height)
            If collapse Then delta = -delta
            If Vertical Then
                form.Width += delta
            Else
                form.Height += delta
            End If
        End If
        m_ControlToHide.Visible = Not collapse
        Invalidate()
    End Sub

    ''' <summary>
    ''' Draws the grip: a row of raised dots along the middle of the splitter.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim grip As Rectangle = GripBounds()
        For i As Integer = 2 To GripLength - 3 Step 4
            Dim x As Integer = IIf(Vertical, grip.X + (grip.Width - 2) \ 2, grip.X + i)
            Dim y As Integer = IIf(Vertical, grip.Y + i, grip.Y + (grip.Height - 2) \ 2)
            e.Graphics.FillRectangle(SystemBrushes.ControlLightLight, x, y, 1, 1)
            e.Graphics.FillRectangle(SystemBrushes.ControlDark, x + 1, y + 1, 1, 1)
        Next
    End Sub
End Class
