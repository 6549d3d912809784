''' <summary>
''' Properties of the CodeLib database: the caller fills the name, the item count of each open
''' library and the size, owner and creation date read from sp_helpdb.
''' </summary>
Partial Public Class DatabasePropertiesDialog

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

End Class
