Partial Public Class FontPickerComboBox
	Inherits ComboBox

	Private components As System.ComponentModel.IContainer

	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			_fontNameMap.Clear()
			_fontNameMap = Nothing
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		'
		'FontPickerComboBox
		'
		Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))

	End Sub
End Class
