' Windows form that sends the text in rtbSource to one of three remote web services, chosen by
' ComboBox1, and shows the returned text in rtbDescription. The load handler fills ComboBox1 with
' the engine entries and binds ComboBox2 to LanguagePair items. The selection handler shows
' ComboBox2 only for the third engine, whose ShortName is passed to that service. While a call
' runs, a WaitForm is shown and both buttons are disabled. The WaitForm is closed through
' parentForm.
Imports System.Drawing.Drawing2D

Public Class TranslateForm

    Private parentForm As System.Windows.Forms.Form

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim result As String = Nothing

        rtbDescription.Clear()

        ' Disabling both buttons blocks a second request or a clear while the blocking call runs.
        ' They are re-enabled after either branch of the length check.
        btnOK.Enabled = False
        Button1.Enabled = False

        ' Needs at least three characters. For example, "ab" has length 2 and gets the information
        ' message instead.
        If rtbSource.Text.Length > 2 Then
            Dim progress As New WaitForm
            progress.Label1.Text = "Converting..."
            progress.Show()

            Try
                ' The case numbers match the insertion order in the load handler.
                Select Case ComboBox1.SelectedIndex()
                    Case 0
                        Dim ws As New net.kamalpatel.www.KamalPatelService()
                        ' The timeout is in milliseconds, so each call may wait up to 35 seconds.
                        ws.Timeout = 35000
                        result = ws.Execute(rtbSource.Text)
                    Case 1
                        Dim ws As New com.aspalliance.www.AspAllianceService()
                        ws.Timeout = 35000
                        result = ws.TranslateCSharpToVB(rtbSource.Text)
                    Case 2
                        Dim ws As New net.xmlforasp.www.XmlForAspService()
                        ws.Timeout = 35000
                        ' Because ValueMember is ShortName, SelectedValue is a code such as
                        ' "en_fr".
                        result = ws.BabelFish(CStr(ComboBox2.SelectedValue), rtbSource.Text)
                    Case Else
                        ' Here result stays Nothing and is still assigned to rtbDescription below.
                        MessageBox.Show("Unknown", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Select

                rtbDescription.Text = result

            Catch ex As Exception

                ' A failed call skips the assignment of result and leaves rtbDescription cleared.
                MessageBox.Show(ex.Message.ToString, "Error " & Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)

            End Try

            ' Reached after both success and a caught failure, so the wait form is closed either
            ' way.
            progress.Closer(CType(parentForm, MainForm))
        Else
            MessageBox.Show("You need to place some C# source in the first TextArea.", "Information " & Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        btnOK.Enabled = True
        Button1.Enabled = True

    End Sub

    Private Sub frmTranslate_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        Dim br As LinearGradientBrush
        ' The gradient runs diagonally across the form's full width and height. The brush is
        ' disposed right after filling to release its GDI+ resources.
        br = New LinearGradientBrush(New Rectangle(0, 0, Me.Width, Me.Height), Color.WhiteSmoke, Color.DarkGray, Drawing2D.LinearGradientMode.ForwardDiagonal)
        e.Graphics.FillRectangle(br, 0, 0, Me.Width, Me.Height)
        br.Dispose()

    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        rtbDescription.Clear()
        rtbSource.Clear()
    End Sub

    Private Sub frmTranslate_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' These positions fix the indices used by the Select Case in the OK handler and by the
        ' visibility check.
        ComboBox1.Items.Insert(0, "(C#-VB.Net) Kamal Patel.Net engine")
        ComboBox1.Items.Insert(1, "(C#-VB.Net) AspAlliance engine")
        ComboBox1.Items.Insert(2, "(Translation) BabelFish Translation")
        ComboBox1.SelectedIndex = 0

        'Combo2
        Dim list As ArrayList = New ArrayList
        list.Add(New LanguagePair("en_zh", "English to Chinese"))
        list.Add(New LanguagePair("en_fr", "English to French"))
        list.Add(New LanguagePair("en_de", "English to German"))
        list.Add(New LanguagePair("en_it", "English to Italian"))
        list.Add(New LanguagePair("en_ja", "English to Japanese"))
        list.Add(New LanguagePair("en_ko", "English to Korean"))
        list.Add(New LanguagePair("en_pt", "English to Portuguese"))
        list.Add(New LanguagePair("en_es", "English to Spanish"))
        list.Add(New LanguagePair("zh_en", "Chinese to English"))
        list.Add(New LanguagePair("fr_en", "French to English"))
        list.Add(New LanguagePair("fr_de", "French to German"))
        list.Add(New LanguagePair("de_en", "German to English"))
        list.Add(New LanguagePair("de_fr", "German to French"))
        list.Add(New LanguagePair("it_en", "Italian to English"))
        list.Add(New LanguagePair("ja_en", "Japanese to English"))
        list.Add(New LanguagePair("ko_en", "Korean to English"))
        list.Add(New LanguagePair("pt_en", "Portuguese to English"))
        list.Add(New LanguagePair("ru_en", "Russian to English"))
        list.Add(New LanguagePair("es_en", "Spanish to English"))
        ' The list displays LongName while SelectedValue yields ShortName.
        ComboBox2.DataSource = list
        ComboBox2.DisplayMember = "LongName"
        ComboBox2.ValueMember = "ShortName"
        ComboBox2.SelectedIndex = 0
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' Only the third engine takes a language pair, so ComboBox2 is hidden for the others.
        If ComboBox1.SelectedIndex = 2 Then
            ComboBox2.Visible = True
        Else
            ComboBox2.Visible = False
        End If
    End Sub
End Class
