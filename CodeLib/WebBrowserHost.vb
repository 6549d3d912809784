' Wraps a CodeLib.Html.HtmlControl in a user control that builds and configures the browser in its
' constructor, then passes its events on to its own subscribers. Navigation is started through
' NavigateTo, and each inner browser event is re-raised under this control's own event names with
' the same sender and arguments.
Option Strict On
Option Explicit On

Imports CodeLib.Html

Partial Public Class WebBrowserHost
    Inherits System.Windows.Forms.UserControl

#Region " 事件 "
    ''' <summary>
    ''' The delegates take the CodeLib.Html event-argument types unchanged, so handlers receive
    ''' exactly what the inner browser supplied.
    ''' </summary>
    Public Delegate Sub NavigateHandler(ByVal sender As Object, ByVal e As BrowserNavigateEventArgs)
    Public Delegate Sub NavigateCancelHandler(ByVal sender As Object, ByVal e As BrowserNavigateCancelEventArgs)
    Public Delegate Sub TitleChangeHandler(ByVal sender As Object, ByVal e As BrowserTitleChangeEventArgs)
    Public Delegate Sub StatusChangeHandler(ByVal sender As Object, ByVal e As BrowserStatusChangeEventArgs)
    Public Delegate Sub ProgressChangeHandler(ByVal sender As Object, ByVal e As BrowserProgressChangeEventArgs)
    Public Event NavigationCanceled As NavigateCancelHandler
    Public Event Navigated As NavigateHandler
    Public Event TitleChanged As TitleChangeHandler
    Public Event StatusChanged As StatusChangeHandler
    Public Event ProgressChanged As ProgressChangeHandler
#End Region

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化代码
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(WebBrowserHost))
        ' The browser is created here rather than in InitializeComponent, so the Handles clauses
        ' below only attach once this assignment runs.
        Me.webBrowser = New CodeLib.Html.HtmlControl()
        ' BeginInit and the matching EndInit bracket the property settings so the ActiveX host
        ' applies them together; EndInit must follow Controls.Add.
        CType(Me.webBrowser, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.webBrowser.AllowInPlaceNavigation = False
        ' Anchoring all four edges keeps the browser stretched to the host as it resizes from the
        ' initial 616 by 320 size.
        Me.webBrowser.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.webBrowser.Body = ""
        Me.webBrowser.Border3d = True
        Me.webBrowser.Enabled = True
        Me.webBrowser.FlatScrollBars = True
        Me.webBrowser.Html = ""
        Me.webBrowser.Location = New System.Drawing.Point(0, 0)
        Me.webBrowser.Name = "webBrowser"
        ' The saved ActiveX state is read from this class's resources under the key
        ' "webBrowser.OcxState".
        Me.webBrowser.OcxState = CType(resources.GetObject("webBrowser.OcxState"), System.Windows.Forms.AxHost.State)
        Me.webBrowser.ScriptEnabled = False
        Me.webBrowser.ScriptObject = Nothing
        Me.webBrowser.ScrollBarsEnabled = True
        Me.webBrowser.Size = New System.Drawing.Size(616, 320)
        Me.webBrowser.TabIndex = 0
        Me.Controls.Add(Me.webBrowser)
        Me.ResumeLayout(False)
        CType(Me.webBrowser, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub

    ''' <summary>
    ''' The URL is passed straight to the inner browser without checks.
    ''' </summary>
    Public Sub NavigateTo(ByVal url As String)
        webBrowser.Navigate(url)
    End Sub

    ''' <summary>
    ''' The inner browser's sender is forwarded, not Me, so subscribers see the HtmlControl as
    ''' sender.
    ''' </summary>
    Private Sub OnTitleChange(ByVal sender As Object, ByVal e As BrowserTitleChangeEventArgs) Handles webBrowser.TitleChange
        RaiseEvent TitleChanged(sender, e)
    End Sub

    Private Sub OnStatusBarChange(ByVal sender As Object, ByVal e As BrowserStatusChangeEventArgs) Handles webBrowser.StatusTextChange
        RaiseEvent StatusChanged(sender, e)
    End Sub

    Private Sub NavigateComplete(ByVal sender As Object, ByVal e As CodeLib.Html.BrowserNavigateEventArgs) Handles webBrowser.NavigateComplete
        RaiseEvent Navigated(sender, e)
    End Sub

    ''' <summary>
    ''' Fires for every BeforeNavigate, before any cancel decision, passing the cancellable
    ''' arguments on to subscribers.
    ''' </summary>
    Private Sub BeforeNavigateToUrl(ByVal sender As Object, ByVal e As CodeLib.Html.BrowserNavigateCancelEventArgs) Handles webBrowser.BeforeNavigate
        RaiseEvent NavigationCanceled(sender, e)
    End Sub

    Private Sub OnProgressChanged(ByVal sender As Object, ByVal e As BrowserProgressChangeEventArgs) Handles webBrowser.ProgressChange
        RaiseEvent ProgressChanged(sender, e)
    End Sub
End Class
