Partial Class WebEditorForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents tacCode As ICSharpCode.TextEditor.TextEditorControl
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.StatusBar2 = New System.Windows.Forms.StatusBar
        Me.sbp0 = New System.Windows.Forms.StatusBarPanel
        Me.sbp1 = New System.Windows.Forms.StatusBarPanel
        Me.sbp2 = New System.Windows.Forms.StatusBarPanel
        Me.sbp3 = New System.Windows.Forms.StatusBarPanel
        CType(Me.sbp0, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbp1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbp2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbp3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StatusBar2
        '
        Me.StatusBar2.Location = New System.Drawing.Point(0, 528)
        Me.StatusBar2.Name = "StatusBar2"
        Me.StatusBar2.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbp0, Me.sbp1, Me.sbp2, Me.sbp3})
        Me.StatusBar2.ShowPanels = True
        Me.StatusBar2.Size = New System.Drawing.Size(750, 22)
        Me.StatusBar2.TabIndex = 0
        Me.StatusBar2.Text = "StatusBar2"
        '
        'sbp0
        '
        Me.sbp0.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbp0.Width = 334
        '
        'sbp1
        '
        '
        'sbp2
        '
        '
        'sbp3
        '
        '
        'frmWebEdit
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmWebEdit"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "WEB Editor"
        CType(Me.sbp0, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbp1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbp2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbp3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents StatusBar2 As System.Windows.Forms.StatusBar
    Friend WithEvents sbp0 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbp1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbp2 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbp3 As System.Windows.Forms.StatusBarPanel

End Class
