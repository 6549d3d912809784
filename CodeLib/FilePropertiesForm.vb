''' <summary>
''' Rename/properties dialog for a library, an item, a picture or an attached file. Type picks the
''' panel that is shown; the caller fills txtName and the labels of that panel and reads txtName
''' back when the dialog returns OK.
''' </summary>
Partial Public Class FilePropertiesForm

    Public Enum FileType
        Category
        ItemFolder
        Item
        Picture
        _Script
    End Enum

    Private _type As FileType = FileType.Category

    ''' <summary>
    ''' True when the caller put its own image into PictureBox2; False hides the image box.
    ''' </summary>
    Public customIcon As Boolean = True

    ''' <summary>
    ''' The tree node being renamed, for its location and child count. May stay Nothing.
    ''' </summary>
    Public tnNew As TreeNode

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Property Type() As FileType
        Get
            Return _type
        End Get
        Set(ByVal Value As FileType)
            _type = Value
        End Set
    End Property

    Private Sub FilePropertiesForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Category is a library, Item a node with children, ItemFolder a node without.
        PanelDB.Visible = (_type = FileType.Category)
        PanelParent.Visible = (_type = FileType.Item)
        PanelChild.Visible = (_type = FileType.ItemFolder)
        PanelFile.Visible = (_type = FileType._Script)
        PanelPic.Visible = (_type = FileType.Picture)

        If Not tnNew Is Nothing Then
            lblParentPath.Text = tnNew.FullPath
            lblChildPath.Text = tnNew.FullPath
            lblParentCount.Text = tnNew.GetNodeCount(True).ToString()
        End If

        If Not customIcon Then
            PictureBox2.Visible = False
            txtName.Left = PictureBox2.Left
            txtName.Width = btnCancel.Right - txtName.Left
        End If
        txtName.SelectAll()
        txtName.Focus()
    End Sub

    Private Sub txtName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
        ' A blank name cannot be saved.
        btnOK.Enabled = txtName.Text.Trim().Length > 0
    End Sub

End Class
