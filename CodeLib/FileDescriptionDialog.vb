''' <summary>
''' Asked when a file of the same name is already attached to the item: lblFileSrc describes the
''' stored file, lblFileDesc the new one. Yes replaces the stored file, No keeps it.
''' </summary>
Partial Public Class FileDescriptionDialog

    Private _fileName As String = ""

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        PictureBox1.Image = SystemIcons.Question.ToBitmap()
    End Sub

    Public Property FileName() As String
        Get
            Return _fileName
        End Get
        Set(ByVal Value As String)
            _fileName = Value
            lblMessage.Text = "This item already has a file named '" & Value & "'."
        End Set
    End Property

End Class
