Partial Class ViewerForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents pbViewer As PictureBoxEx
    Friend WithEvents tacCode As ICSharpCode.TextEditor.TextEditorControl
    Friend WithEvents bvViewer As System.ComponentModel.Design.ByteViewer
    Friend WithEvents StatusBar1 As ThemedStatusBar

    Friend WithEvents PositionPanel As OwnerDrawPanel
    Friend WithEvents SizePanel As OwnerDrawPanel
    Friend WithEvents TypePanel As OwnerDrawPanel
    Friend WithEvents InfoPanel As OwnerDrawPanel
    Friend WithEvents ZoomPanel As OwnerDrawPanel
    Friend WithEvents tcbAddress As UtilityLibrary.WinControls.TextComboBox

    Friend WithEvents picPrintDocument As System.Drawing.Printing.PrintDocument
    Friend WithEvents PrintPreviewDialog1 As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents PageSetupDialog1 As System.Windows.Forms.PageSetupDialog
    Friend WithEvents panelRight As System.Windows.Forms.Panel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(750, 550)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmViewer"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Viewer"
    End Sub

End Class
