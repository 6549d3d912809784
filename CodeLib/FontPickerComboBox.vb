Imports System.Drawing.Text
Imports System.Drawing.Drawing2D

Public Class FontPickerComboBox
	Inherits ComboBox
	Public _fontNameMap As New Hashtable
	Private frm As LoadingForm

	Sub New()
		frm = New LoadingForm
		frm.ShowLoading()
		InitializeComponent()
		' OwnerDrawVariable makes the control call OnMeasureItem per item, where every row is
		' given a 40-pixel height.
		DrawMode = DrawMode.OwnerDrawVariable
		DropDownWidth = 300
		MaxDropDownItems = 14
		LoadInstalledFonts()
		Text = "Arial"
	End Sub

	Protected Overrides Sub OnMeasureItem(ByVal e As MeasureItemEventArgs)
		e.ItemHeight = 40
	End Sub

	Private Sub LoadInstalledFonts()
		_fontNameMap.Clear()
		Items.Clear()

		Dim myFontCollection As New InstalledFontCollection
		' The bar's maximum equals the family count, and AddFontFamilies steps it once per family,
		' including skipped ones.
		frm.Timer1.Enabled = False
		frm.ProgressBar1.Maximum = myFontCollection.Families.Length

		AddFontFamilies(myFontCollection.Families, False)
		frm.Close()
	End Sub

	Public Sub AddFontFamilies(ByVal fontf() As FontFamily, Optional ByVal SortItems As Boolean = False)
		Dim MyFont1 As Font = Nothing
		BeginUpdate()

		For Each GG As FontFamily In fontf
			' Tries Regular, then Bold, then Italic; a family with none of these leaves MyFont1
			' Nothing and is skipped.
			If GG.IsStyleAvailable(FontStyle.Regular) Then
				MyFont1 = New System.Drawing.Font(GG, 12)
			ElseIf GG.IsStyleAvailable(FontStyle.Bold) Then
				MyFont1 = New System.Drawing.Font(GG, 12, FontStyle.Bold)
			Else
				If GG.IsStyleAvailable(FontStyle.Italic) Then
					Dim sFont As New System.Drawing.Font(GG, 12, FontStyle.Italic)
					MyFont1 = sFont
				End If
			End If

			If MyFont1 IsNot Nothing Then
				Try
					' Hashtable.Add throws on a duplicate name, so the catch shows the message and
					' that item is not added.
					_fontNameMap.Add(MyFont1.Name, GG)
					If SortItems Then
						' Inserting each name at index 0 lists the families in reverse input
						' order.
						Items.Insert(0, MyFont1.Name)
					Else
						Items.Add(MyFont1.Name)
					End If

				Catch ex As Exception
					MessageBox.Show(ex.Message.ToString)
				End Try
				MyFont1.Dispose()
				MyFont1 = Nothing
			End If

			frm.ProgressBar1.PerformStep()
		Next
		EndUpdate()
	End Sub
End Class
