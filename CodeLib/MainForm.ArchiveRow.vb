' Builds one FileList row per archive entry, showing its title, a Slipt column, original and
' compressed sizes, the space saved as a percentage, and a detail text.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements ICodeLibraryView

#Region " Form Code "

    ''' <summary>
    ''' A CompressedSize of -1 marks an unknown compressed size, shown as "?".
    ''' </summary>
    Private Sub AddProgressRow(ByVal Title As String, ByVal OriginalSize As Long, ByVal CompressedSize As Long, ByVal Slipt As String, ByVal Detail As String)
        Dim MaxValue As Single = 0, Value As Single = 0
        Dim bfb As Single = 0
        Dim iSubItem As New ListViewItem
        iSubItem.Text = Title
        If OriginalSize = CompressedSize Then
            iSubItem.ForeColor = Color.DarkGreen
        End If
        ' With this off, sub-items keep their own default colours, so the dark green applies only
        ' to the title cell.
        iSubItem.UseItemStyleForSubItems = False
        iSubItem.SubItems.Add(Slipt)
        iSubItem.SubItems.Add(FormatNumber(OriginalSize, 0, , , ).ToString.ToString)
        If CompressedSize <> -1 Then
            iSubItem.SubItems.Add(FormatNumber(CompressedSize, 0, , , ).ToString)
        Else
            iSubItem.SubItems.Add("?")
        End If
        If OriginalSize > 0 AndAlso CompressedSize <> -1 Then
            MaxValue = CompressedSize : Value = OriginalSize
            ' Saving is the share of the original removed, e.g. 1000 bytes compressed to 250 gives
            ' 100 - 25 = 75; growth gives a negative value.
            bfb = 100.0F - (MaxValue / Value * 100.0F)
            iSubItem.SubItems.Add(bfb.ToString("F") & "%")
        Else
            ' A zero original size shows 0%; otherwise a negative original size or an unknown
            ' (-1) compressed size shows "?".
            Select Case OriginalSize
                Case 0
                    iSubItem.SubItems.Add("0%")
                Case Else
                    iSubItem.SubItems.Add("?")
            End Select
        End If
        iSubItem.SubItems.Add(Detail)
        ' The row is appended after all existing items.
        FileList.Items.Add(iSubItem)
    End Sub
#End Region

End Class
