Imports System.IO
Imports SharpDownload

''' <summary>
''' Shown when CodeLib.chm is missing: downloads it with SharpDownload.FileDownload from the
''' address kept in the registry value "HelpURL" into the program folder, and closes with OK
''' once the file is there.
''' </summary>
Partial Public Class UpdateHelpForm

    Private _download As FileDownload
    ' What the last download event reported, for the form's thread.
    Private _fileSize As Long
    Private _failMessage As String

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        PictureBox1.Image = SystemIcons.Information.ToBitmap()
    End Sub

    Private ReadOnly Property HelpFile() As String
        Get
            Return Path.Combine(Application.StartupPath, "CodeLib.chm")
        End Get
    End Property

    Private Sub UpdateHelpForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtURL.Text = GetSetting(LibraryConfig.Passphrase, "Settings", "HelpURL", "")
    End Sub

    Private Sub btnDownload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDownload.Click
        Dim url As String = txtURL.Text.Trim()
        SaveSetting(LibraryConfig.Passphrase, "Settings", "HelpURL", url)

        btnDownload.Enabled = False
        txtURL.ReadOnly = True
        lblStatus.Text = "Connecting..."
        _download = New FileDownload()
        _download.LocalFolder = Application.StartupPath & Path.DirectorySeparatorChar
        _download.DeletePartsAfterCombine = True
        AddHandler _download.DownloadStartedEvent, AddressOf OnDownloadStarted
        AddHandler _download.DataReceivedEvent, AddressOf OnDataReceived
        AddHandler _download.DownloadCompletedEvent, AddressOf OnDownloadCompleted
        AddHandler _download.DownloadFailedEvent, AddressOf OnDownloadFailed
        AddHandler _download.DownloadStoppedEvent, AddressOf OnDownloadStopped
        Dim worker As New System.Threading.Thread(AddressOf RunDownload)
        worker.IsBackground = True
        worker.Start(url)
    End Sub

    ''' <summary>
    ''' Runs on the worker thread; an error that FileDownload does not report as an event is
    ''' reported here, so it cannot end the program. An address whose port is no number makes the
    ''' SourceAddress setter throw, so it is set here too.
    ''' </summary>
    Private Sub RunDownload(ByVal url As Object)
        Try
            _download.SourceAddress = CStr(url)
            _download.StartDownload()
        Catch ex As Exception
            OnDownloadFailed(New FileDownload.DownloadFailedEventArgs(ex.Message))
        End Try
    End Sub

    ' The download events arrive on worker threads and are passed to the form's thread; once the
    ' form is closed they are dropped.
    Private Sub PostToForm(ByVal action As MethodInvoker)
        Try
            If IsHandleCreated AndAlso Not IsDisposed Then BeginInvoke(action)
        Catch ex As InvalidOperationException
        End Try
    End Sub

    Private Sub OnDownloadStarted(ByVal e As FileDownload.DownloadStartedEventArgs)
        _fileSize = e.FileSize
        PostToForm(AddressOf ShowStarted)
    End Sub

    ' FileDownload reports the start after it has started every part, so a part that failed or
    ' stopped at once has already turned Download back on: its message stays.
    Private Sub ShowStarted()
        If btnDownload.Enabled Then Return
        ProgressBar1.Maximum = CInt(Math.Max(1, Math.Min(_fileSize, Integer.MaxValue)))
        lblStatus.Text = "Downloading " & FormatNumber(_fileSize, 0) & " bytes..."
    End Sub

    Private Sub OnDataReceived(ByVal e As FileDownload.DataReceivedEventArgs)
        PostToForm(AddressOf ShowProgress)
    End Sub

    Private Sub ShowProgress()
        ProgressBar1.Value = CInt(Math.Min(_download.BytesDownloaded, ProgressBar1.Maximum))
    End Sub

    Private Sub OnDownloadCompleted(ByVal e As FileDownload.DownloadCompletedEventArgs)
        PostToForm(AddressOf FinishDownload)
    End Sub

    Private Sub OnDownloadFailed(ByVal e As FileDownload.DownloadFailedEventArgs)
        _failMessage = e.Message
        PostToForm(AddressOf ShowFailed)
    End Sub

    ' A part that stops before it is complete leaves the file unfinished.
    Private Sub OnDownloadStopped(ByVal e As FileDownload.DownloadStoppedEventArgs)
        _failMessage = "part " & e.PartNumber & " stopped."
        PostToForm(AddressOf ShowFailed)
    End Sub

    Private Sub ShowFailed()
        lblStatus.Text = "Download failed: " & _failMessage
        btnDownload.Enabled = True
        txtURL.ReadOnly = False
    End Sub

    ''' <summary>
    ''' Closing the dialog stops a download that is still running.
    ''' </summary>
    Private Sub UpdateHelpForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not _download Is Nothing AndAlso Me.DialogResult <> DialogResult.OK Then
            _download.Command = FileDownload.FileDownloadCommandEnum.Stop
        End If
    End Sub

    ''' <summary>
    ''' The file is saved under the name in the address; it is renamed to CodeLib.chm when the
    ''' address names it otherwise.
    ''' </summary>
    Private Sub FinishDownload()
        Dim saved As String = _download.LocalFolder & _download.DownloadInfo.FileName
        Try
            If File.Exists(saved) AndAlso String.Compare(Path.GetFullPath(saved), Path.GetFullPath(HelpFile), True) <> 0 Then
                If File.Exists(HelpFile) Then File.Delete(HelpFile)
                File.Move(saved, HelpFile)
            End If
        Catch ex As Exception
            lblStatus.Text = ex.Message
        End Try
        If File.Exists(HelpFile) Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            lblStatus.Text = "The help file was not saved."
            btnDownload.Enabled = True
            txtURL.ReadOnly = False
        End If
    End Sub

End Class
