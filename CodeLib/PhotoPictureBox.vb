''' <summary>
''' The picture of PhotosPane: the program's PictureBoxEx under the pane's name (its Zoom size mode
''' is KeepRatio).
''' </summary>
Public Class PhotoPictureBox
    Inherits PictureBoxEx
End Class
