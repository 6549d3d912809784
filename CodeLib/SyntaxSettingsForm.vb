' Provides a settings form whose code-type combo box is built at runtime: assigning the write-only
' property copies the given box's items into a new TextComboBox with a fixed layout placed on the
' form.
Imports PinkieControls
Imports UtilityLibrary
Imports UtilityLibrary.WinControls

Partial Public Class SyntaxSettingsForm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public WriteOnly Property _tcbCodeType() As UtilityLibrary.WinControls.TextComboBox
        Set(ByVal Value As UtilityLibrary.WinControls.TextComboBox)
            ' Each assignment creates and adds another box, and any box added earlier stays in
            ' Controls.
            Me.TextComboBox1 = New UtilityLibrary.WinControls.TextComboBox
            Dim vItem As String
            ' Only the item text is copied, so later changes to Value's list do not reach this
            ' form.
            For Each vItem In Value.Items
                Me.TextComboBox1.Items.Add(vItem.ToString)
            Next
            With TextComboBox1
                .Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                .Location = New System.Drawing.Point(1, 1)
                .Name = "TextComboBox1"
                .Size = New System.Drawing.Size(232, 18)
                .TabIndex = 0
                .ToolBarUse = False
            End With
            Me.Controls.Add(TextComboBox1)
        End Set
    End Property

End Class
