Imports CodeLib.Win32

Public Class ThemedStatusBar
    Inherits StatusBar

#Region "Constructor"

    Private m_isWinXP As Boolean = False

    Public Shared VisualStylesActive As Boolean

    Private Const vbButton As String = "Button"

    Private Const vbToolBar As String = "Toolbar"

    Public Sub New()

        'Turn sizing grip off
        SizingGrip = False

        'Turn on panels for this class
        ShowPanels = True

        'Check if this is XP or not
        If System.Environment.OSVersion.Version.Major > 5 Then
            'Vista or higher
            m_isWinXP = True

        Else
            'Look for major=5 and minor >= 1
            If System.Environment.OSVersion.Version.Major = 5 AndAlso System.Environment.OSVersion.Version.Minor >= 1 Then
                'Is xp or 2003
                m_isWinXP = True
            End If
        End If

        ' Shared flag: each new bar overwrites it for every panel, and a panel reads it only in
        ' its constructor, so a panel made before any bar sees False and draws itself.
        VisualStylesActive = m_isWinXP

        'does the call to uxtheme succeed?
        Try
            Dim p As IntPtr
            p = IntPtr.Zero

            'try to get a theme handle
            If ThemedStatusBar.VisualStylesActive Then
                ' Reading Handle creates the window handle now, so the theme can be opened against
                ' this control.
                p = WindowsAPI.OpenThemeData(Handle, vbButton)

                If p.Equals(IntPtr.Zero) Then
                    'no theme handle, can't draw with theme
                    VisualStylesActive = False
                End If
            End If

            ' The theme data is only probed here and not kept for drawing.
            WindowsAPI.CloseThemeData(p)
        Catch ex As Exception
            ' Any exception from the theme probe means the panels draw themselves instead.
            VisualStylesActive = False
        End Try

    End Sub

#End Region

#Region "Protected methods"
    Protected Overrides Sub OnDrawItem(ByVal sbdievent As StatusBarDrawItemEventArgs)
        ' Only OwnerDrawPanel panels, and only when unthemed, skip the base drawing.
        If ThemedStatusBar.VisualStylesActive = False AndAlso TypeOf sbdievent.Panel Is OwnerDrawPanel Then
            CType(sbdievent.Panel, OwnerDrawPanel).DrawPanel(sbdievent)
        Else
            MyBase.OnDrawItem(sbdievent)
        End If

    End Sub
#End Region

End Class

Public Class OwnerDrawPanel
    Inherits StatusBarPanel
    Private m_format As StringFormat

#Region "Constructor"
    Public Sub New()
        MyBase.New()
        m_format = New StringFormat
        ' The style is fixed here and does not follow later changes to VisualStylesActive.
        If ThemedStatusBar.VisualStylesActive Then
            Style = StatusBarPanelStyle.Text
            BorderStyle = StatusBarPanelBorderStyle.Sunken
        Else
            Style = StatusBarPanelStyle.OwnerDraw
            BorderStyle = StatusBarPanelBorderStyle.None
            m_format.LineAlignment = StringAlignment.Center
        End If
    End Sub

#End Region

#Region "Protected methods"

    ''' <summary>
    ''' Paints the border for the ownerdrawn panels
    ''' </summary>
    ''' <param name="drawEventArgs">StatusBarDrawItemEventArgs</param>
    ''' <remarks></remarks>
    Protected Overridable Sub DrawBorder(ByVal drawEventArgs As StatusBarDrawItemEventArgs)
        Dim ga As Graphics = drawEventArgs.Graphics

        'Determine how much space to chop off
        Dim spaceWidth As Integer = drawEventArgs.Bounds.Width - 1

        'Create a rectangle and find a pen
        Dim rc2 As New Rectangle(drawEventArgs.Bounds.X, drawEventArgs.Bounds.Y, _
            spaceWidth, drawEventArgs.Bounds.Height - 1)

        Dim p As Pen = SystemPens.ControlDark

        'Draw the divider line
        ga.DrawRectangle(p, rc2)

    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Draws the panel
    ''' </summary>
    ''' <param name="drawEventArgs"></param>
    ''' <remarks></remarks>
    Public Overridable Sub DrawPanel(ByVal drawEventArgs As System.Windows.Forms.StatusBarDrawItemEventArgs)
        Select Case Me.Alignment
            Case HorizontalAlignment.Right
                m_format.Alignment = StringAlignment.Far

            Case HorizontalAlignment.Center
                m_format.Alignment = StringAlignment.Center
            Case Else
                m_format.Alignment = StringAlignment.Near
        End Select

        ' 2 px margin, plus the icon width: a 16 px icon puts text 18 px in, leaving Bounds.Width
        ' - 20 for it.
        Dim textOffset As Integer = 2

        'Leave room for the icon
        If Icon IsNot Nothing Then
            textOffset += Icon.Width
        End If

        ' ToSize truncates the measured size, so the text row height is rounded down.
        Dim sz As Size = drawEventArgs.Graphics.MeasureString(Text, drawEventArgs.Font).ToSize()

        'Get textstarting point
        Dim pnt As New Rectangle(drawEventArgs.Bounds.Location, sz)

        'Write text
        Dim rc As New RectangleF(pnt.X + textOffset, drawEventArgs.Bounds.Y + 2, _
            drawEventArgs.Bounds.Width - textOffset - 2, sz.Height)
        Dim textBrush As New SolidBrush(drawEventArgs.ForeColor)
        Try
            drawEventArgs.Graphics.DrawString(Text, drawEventArgs.Font, _
                textBrush, rc, m_format)
        Finally
            textBrush.Dispose()
        End Try

        'Draw border
        DrawBorder(drawEventArgs)
    End Sub

#End Region

#Region "IDisposable Members"

    ''' <summary>
    ''' Disposing resources in <see cref="StringFormat"/>
    ''' </summary>
    ''' <param name="disposing">boolean</param>
    ''' <remarks>
    ''' Never call this method directly
    ''' This method is called by clients on the inheritchain for
    ''' proper disposing pattern
    ''' Calling the base class to allow the inheriting class to dispose
    ''' properly - the same that we hope the inherit will do if they inherit
    ''' in the future
    ''' </remarks>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' The panel owns m_format, which every DrawPanel call reuses.
            m_format.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

End Class
