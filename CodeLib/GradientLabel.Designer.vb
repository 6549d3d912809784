Partial Class GradientLabel
    Inherits System.Windows.Forms.Label

    Private components As System.ComponentModel.Container

    Protected Overloads Overrides Sub Dispose(ByVal isDisposing As Boolean)
        ' Clean up any resources being used.
        If Not lgBrush Is Nothing Then lgBrush.Dispose()
        MyBase.Dispose(isDisposing)

    End Sub


    Private Sub InitializeComponent()
        Components = New System.ComponentModel.Container()
        Me.Size = New System.Drawing.Size(276, 23)
        Me.Font = New System.Drawing.Font("Arial", 8.25)
    End Sub

End Class
