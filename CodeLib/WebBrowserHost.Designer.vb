Option Strict On
Option Explicit On

Partial Class WebBrowserHost
    Inherits System.Windows.Forms.UserControl

    'UserControl 覆写 Dispose，以清理组件列表。
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents webBrowser As CodeLib.Html.HtmlControl

    '注意: 以下过程是Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Name = "WebOCHostCtrl"
        Me.Size = New System.Drawing.Size(616, 320)
    End Sub

End Class
