' Builds a bug-report form that fills itself with application, operating system, runtime and
' loaded-assembly details when it loads. The send button is enabled only while the bug description
' has text. On send, the reporter's text and the gathered details are assembled into a subject and
' body and shown for confirmation. Confirmed reports go out by SMTP, and the form opens a mailto
' link instead if that fails.
Imports System.Web.Mail
Imports Microsoft.Win32
Public Class BugReportForm

#Region "Private"
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim aboutForm As AboutBox
        Dim attr As System.Reflection.AssemblyCopyrightAttribute = _
            CType(System.Attribute.GetCustomAttribute( _
             System.Reflection.Assembly.GetExecutingAssembly( _
              ), GetType( _
               System.Reflection.AssemblyCopyrightAttribute) _
            ), System.Reflection.AssemblyCopyrightAttribute)
        aboutForm = New AboutBox
        Me.txtAppName.Text = aboutForm.Title
        Me.txtVersion.Text = aboutForm.Version
        Me.txtOS.Text = SystemInfo.NameOperative() & " - " & SystemInfo.VersionOperative()
        ' The runtime version is added to the label's own caption, so the caption text later
        ' copied into the mail body carries it.
        Me.lblFramework.Text = lblFramework.Text & " " & System.Runtime.InteropServices.RuntimeEnvironment.GetSystemVersion()
        Me.txtReporter.Text = Environment.UserName.ToString()

        Dim myAssembly As System.Reflection.Assembly
        Dim myName As System.Reflection.AssemblyName
        ' Each assembly gets its own Try, so one assembly whose name or version cannot be read is
        ' skipped and the rest are still listed.
        For Each myAssembly In AppDomain.CurrentDomain.GetAssemblies()
            Try
                myName = myAssembly.GetName()
                '這兩行就是取出名稱和版本，where是存放這些資訊的rtbComList
                Me.rtbComList.AppendText( _
                    myName.Name & " " & myName.Version.ToString() & ControlChars.NewLine _
                )
            Catch ex As Exception
            End Try
        Next

        Dim objRegKey As Microsoft.Win32.RegistryKey = Nothing
        Try
            ' If the key or its Version value is missing, the exception jumps past the DataAccess
            ' lookup too, and neither registry line is added.
            objRegKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Internet Explorer")
            Me.rtbComList.AppendText("Internet Explorer Version " _
            & objRegKey.GetValue("Version").ToString() & ControlChars.NewLine)
            objRegKey.Close()

            objRegKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\DataAccess")
            Me.rtbComList.AppendText("DataAccess Version " _
            & objRegKey.GetValue("Version").ToString() & ControlChars.NewLine)

            objRegKey.Close()
        Catch ex As Exception
        Finally
            ' When an exception interrupts the block, this closes whichever key was last opened.
            If objRegKey IsNot Nothing Then
                objRegKey.Close()
            End If
        End Try
    End Sub

    Private Sub UpdateSendEnabled(ByVal sender As Object, ByVal e As System.EventArgs) Handles rtbBug.TextChanged
        ' An empty description keeps Send disabled, so a report cannot go out without one.
        If Me.rtbBug.Text = "" Then
            Me.btnSend.Enabled = False
        Else
            Me.btnSend.Enabled = True
        End If
    End Sub

    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnSend.Click
        ' Both buttons stay disabled until the send attempt or cancellation ends, which blocks
        ' repeated sends.
        btnCancel.Enabled = False
        btnSend.Enabled = False
        Dim body As String, Subject As String, Message As String
        ' Message is the reporter caption and name, a blank line, then the bug caption and
        ' description. The body adds the system and error details after it.
        Message = String.Concat(Me.lblReporter.Text, ControlChars.NewLine, Me.txtReporter.Text) & ControlChars.NewLine & ControlChars.NewLine & Me.lblBug.Text & ControlChars.NewLine & Me.rtbBug.Text
        body = Message & ControlChars.NewLine & ControlChars.NewLine & Me.txtOS.Text & "(" & Me.lblFramework.Text & ")" & ControlChars.NewLine & ControlChars.NewLine & Me.lblError.Text & ControlChars.NewLine & Me.rtbError.Text & ControlChars.NewLine & ControlChars.NewLine & Me.lblList.Text & ControlChars.NewLine & Me.rtbComList.Text & ControlChars.NewLine
        ' For example: AppName - 1.0: Bug Report - UserName.
        Subject = String.Concat(New String() {Me.txtAppName.Text, " - ", Me.txtVersion.Text, ": Bug Report - ", Me.txtReporter.Text})

        ' The preview shows only Message, not the full body. Cancel is the default button.
        Select Case MessageBox.Show( _
            Message, "Send Bug", MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            Case Windows.Forms.DialogResult.OK
                Me.Cursor = Cursors.WaitCursor
                Try
                    Dim objMail As New MailMessage
                    objMail.Body = body
                    objMail.To = "bugreports@support.example"
                    objMail.Subject = Subject

                    SmtpMail.Send(objMail)

                Catch ex As Exception
                    ' The subject and body are percent-escaped so that spaces, line breaks and
                    ' ampersands survive inside the mailto query.
                    Try
                        System.Diagnostics.Process.Start( _
                         String.Concat("mailto:bugreports@support.example?subject=", _
                         Uri.EscapeDataString(Subject), "&body=", Uri.EscapeDataString(body)) _
                        )
                    Catch ex2 As Exception
                        ' The user sees an error only when both SMTP and the mailto fallback fail.
                        MessageBox.Show(ex2.Message, "Send Bug", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End Try
                Me.Cursor = Cursors.Default
        End Select
        ' The buttons are re-enabled after a send, a failure or a cancel.
        btnCancel.Enabled = True
        btnSend.Enabled = True
    End Sub

#End Region

End Class
