' Collects a bug report in a form and sends it. On load, the form fills in the application title
' and version, OS and service pack, runtime version and user name. It also lists the loaded
' assembly versions plus a few component versions read from the registry. Typing a description
' enables Send, which builds a subject and body from the labels and boxes, asks for confirmation,
' and has Mailer write a mail file that is then opened. If Mailer reports failure, the report goes
' by SMTP, and if that throws, through a mailto: link.
Option Explicit On

Imports Microsoft.Win32

Public Class BugReportForm

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub BugReportForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim copyRight As System.Reflection.AssemblyCopyrightAttribute = _
                Attribute.GetCustomAttribute( _
                System.Reflection.Assembly.GetExecutingAssembly(), _
                GetType(System.Reflection.AssemblyCopyrightAttribute))

        Dim appinfo As New AssemblyInfo

        Me.txtAppName.Text = appinfo.Title
        Me.txtVersion.Text = appinfo.Version
        Me.txtOS.Text = SystemInfo.GetOSFromRegistry() & " - " & SystemInfo.GetSPNumberFromRegistry()

        ' The label keeps its designer text and gains " v" plus the runtime version, and this
        ' combined text is later copied into the message body.
        Me.lblFramework.Text &= " v" & Environment.Version.ToString

        Me.txtReporter.Text = Environment.UserName.ToString

        ' Add the version numbers of all of the loaded assemblies
        For Each assem As System.Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies
            ' Each assembly has its own Try, so one whose name or version cannot be read is left
            ' out without stopping the rest of the list.
            Try
                Dim name As System.Reflection.AssemblyName = assem.GetName
                Me.rtbComList.AppendText(name.Name & " " & name.Version.ToString & vbCrLf)
            Catch ex As Exception

            End Try
        Next

        'include SP versions in the comlist
        Dim regKey As Microsoft.Win32.RegistryKey = Nothing
        ' The first missing key or value throws, which ends this block. Entries already appended
        ' stay, and later ones are not listed. Each key is closed before the next is opened, and
        ' Finally closes the one open when a lookup throws.
        Try
            regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Internet Explorer")
            Me.rtbComList.AppendText("Internet Explorer Version " & regKey.GetValue("Version").ToString & vbCrLf)
            regKey.Close()
            regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\MSSQLServer\MSSQLServer\CurrentVersion")
            Me.rtbComList.AppendText("SQL Server Version " & regKey.GetValue("CSDVersion").ToString & vbCrLf)
            regKey.Close()
            regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\DataAccess")
            Me.rtbComList.AppendText("DataAccess Version " & regKey.GetValue("Version").ToString & vbCrLf)
            regKey.Close()
        Catch ex As Exception

        Finally
            If Not regKey Is Nothing Then regKey.Close()
        End Try

    End Sub

    Private Sub rtbBug_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rtbBug.TextChanged
        ' Send follows the description box: clearing the text disables it, and any text enables
        ' it.
        If Me.rtbBug.Text = "" Then
            Me.btnSend.Enabled = False
        Else
            Me.btnSend.Enabled = True
        End If
    End Sub

    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click
        ' Both buttons stay disabled while the report is built and sent, so it cannot be started
        ' twice or cancelled midway; the last lines re-enable them whether the user confirmed or
        ' not.
        Me.btnCancel.Enabled = False
        Me.btnSend.Enabled = False

        Dim Description, MessageBody As String
        Dim resp As DialogResult
        Dim Subject, strMailTo As String
        Dim Attachments As ArrayList
        Dim Report As Boolean
        Dim Files() As String
        Dim s As Integer

        Description = Me.lblReporter.Text & vbCrLf & Me.txtReporter.Text & vbCrLf & vbCrLf & _
            Me.lblBug.Text & vbCrLf & Me.rtbBug.Text

        ' The body puts the description first, then the OS with the framework label in
        ' parentheses, then the error box and the component list, each section under its label's
        ' text and separated by blank lines.
        MessageBody = Description & vbCrLf & vbCrLf & Me.txtOS.Text & "(" & Me.lblFramework.Text & ")" & vbCrLf & vbCrLf & _
            Me.lblError.Text & vbCrLf & Me.rtbError.Text & vbCrLf & vbCrLf & _
            Me.lblList.Text & vbCrLf & Me.rtbComList.Text & vbCrLf

        Subject = Me.txtAppName.Text & " - " & Me.txtVersion.Text & " - " & Me.txtReporter.Text & ": Bug Report"

        ' Only the reporter and description are shown for confirmation; Button2 makes Cancel the
        ' default, so pressing Enter does not send.
        resp = MessageBox.Show(Description, "Send Bug", MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

        If resp = Windows.Forms.DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor

            strMailTo = Mailer.MailFolder
            ' The stored Email setting picks the file type: "0" or no stored setting gives
            ' MailFolder & "t.eml", and any other number gives MailFolder & "t.msg".
            If CInt(GetSetting(LibraryConfig.Passphrase, "Settings", "Email", "0")) = 0 Then
                strMailTo &= "t.eml"
            Else
                strMailTo = strMailTo & "t.msg"
            End If

            Attachments = New ArrayList
            If Me.tbAttachment.Text.Trim <> "" Then
                ' Paths come from the comma list built by btnAttach_Click, e.g.
                ' "C:\a.txt,C:\b.log" becomes two attachments; a blank box leaves the list empty.
                Files = Me.tbAttachment.Text.Split(New Char() {","c})
                For s = 0 To Files.Length - 1
                    Attachments.Add(Files(s))
                Next
            End If

            Report = Mailer.SendMail(strMailTo, "", "bugreport@mail.example", Subject, MessageBody, Attachments)

            ' On True, Process.Start opens strMailTo with the program the shell associates with
            ' its extension; if that fails, the error is only shown and SMTP is not tried.
            If Report = True Then
                Try
                    Process.Start(strMailTo)
                Catch ex As Exception
                    ' Report the error to the user.
                    MessageBox.Show(ex.Message.ToString)
                End Try
            Else
                ' No mail file could be written: send the report by SMTP instead.
                SendBySmtp(Subject, MessageBody)
            End If
            ' The cursor is restored only inside the OK branch, since only that branch changed it.
            Me.Cursor = Cursors.Default
        End If
        Me.btnCancel.Enabled = True
        Me.btnSend.Enabled = True
    End Sub

    ''' <summary>
    ''' Sends the report through the SMTP server; when that fails, hands it to the mail program as
    ''' a mailto: link. EscapeDataString percent-encodes line breaks, "&amp;" and "?" so they cannot
    ''' break the query.
    ''' </summary>
    Private Sub SendBySmtp(ByVal Subject As String, ByVal body As String)
        Try
            ' No sender or server is set here, so SmtpMail.Send runs with its own defaults; any
            ' exception it raises switches to the mailto: fallback.
            Dim objMail As New System.Web.Mail.MailMessage
            objMail.Body = body
            objMail.To = "bugreports@support.example"
            objMail.Subject = Subject

            System.Web.Mail.SmtpMail.Send(objMail)
        Catch ex As Exception
            Try
                System.Diagnostics.Process.Start( _
                 String.Concat("mailto:bugreports@support.example?subject=", _
                 Uri.EscapeDataString(Subject), "&body=", Uri.EscapeDataString(body)) _
                )
            Catch ex2 As Exception
                ' Reached only when both the SMTP send and the mailto: launch have failed.
                MessageBox.Show(ex2.Message, "Send Bug", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Try
    End Sub

    Private Sub btnAttach_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAttach.Click
        ' FileName is cleared so no earlier choice is preselected; Multiselect lets one pick
        ' supply several paths.
        Me.OpenFileDialog1.Filter = "All files (*.*)|*.*"
        Me.OpenFileDialog1.Multiselect = True
        Me.OpenFileDialog1.FileName = ""

        If Me.OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' A new selection replaces the earlier list instead of adding to it.
            Me.tbAttachment.Text = ""
            Dim s As Int32
            ' Each path is prefixed with a comma and Substring(1) then drops the leading one:
            ' picking C:\a and C:\b builds ",C:\a,C:\b" and leaves "C:\a,C:\b".
            For s = 0 To Me.OpenFileDialog1.FileNames.Length - 1 Step 1
                Me.tbAttachment.Text = Me.tbAttachment.Text & "," & Me.OpenFileDialog1.FileNames(s)
            Next

            Me.tbAttachment.Text = Me.tbAttachment.Text.Substring(1)
        End If
    End Sub
End Class
