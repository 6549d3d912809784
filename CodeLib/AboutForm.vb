Imports System.Runtime.InteropServices.RuntimeEnvironment
Imports System.Net
Imports Microsoft.Win32
Imports System.Reflection
Imports System.IO

Public Class AboutForm

    Dim mainForm As System.Windows.Forms.Form = System.Windows.Forms.Form.ActiveForm

    ''' <summary>
    ''' Opacity starts at zero so the form stays invisible until Load has filled the list and fades
    ''' it in.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        '呼叫 Windows Form 設計工具所需的方法。
        InitializeComponent()

        '在 InitializeComponent() 呼叫之後加入任何初始化
        Me.Opacity = 0

    End Sub

    Private winver As String
    Private temp As String
    Private sysVar As String
    Private pfadVar As String
    ''' <summary>
    ''' Steps opacity from 1.0 down to 0 in hundredths after the base handler runs; for example, i =
    ''' 50 gives 0.5.
    ''' </summary>
    Protected Overloads Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        MyBase.OnClosing(e)
        Dim i As Integer
        For i = 100 To 0 Step -1
            Me.Opacity = i / 100
        Next
    End Sub

    Private Sub About_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim assemblyAttribute As AssemblyCopyrightAttribute = _
            CType(Attribute.GetCustomAttribute(Assembly.GetExecutingAssembly, GetType(AssemblyCopyrightAttribute)), AssemblyCopyrightAttribute)
        lblCopyright.Text = assemblyAttribute.Copyright
        lblVersion.Text = String.Format("Version {0}", (New AssemblyInfo).Version)

        Dim lvItem As ListViewItem

        ' The key is opened read-only, and its "~MHz" value is the first processor's clock speed,
        ' so a value of 2400 shows as "2400MHz".
        Dim rkCPU As RegistryKey = _
          Registry.LocalMachine.OpenSubKey( _
                "HARDWARE\DESCRIPTION\System\CentralProcessor\0", False)

        '開啟CPU資訊
        lvItem = ListView1.Items.Add("CPU")
        ' Without the Windows hardware key (as under Mono) the processor count stands in.
        If rkCPU Is Nothing Then
            lvItem.SubItems.Add(Environment.ProcessorCount & " processor(s)")
        Else
            lvItem.SubItems.Add(rkCPU.GetValue("~MHz").ToString & "MHz")
            rkCPU.Close()
        End If

        lvItem = ListView1.Items.Add("OS Version")
        ' The OS name and service pack come from SystemInfo helpers, each on its own row.
        lvItem.SubItems.Add(SystemInfo.GetOSFromRegistry())

        lvItem = ListView1.Items.Add("OS ServicePack")
        lvItem.SubItems.Add(SystemInfo.GetSPNumberFromRegistry())

        lvItem = ListView1.Items.Add(".NET Framework")

        lvItem.SubItems.Add(System.Runtime.InteropServices.RuntimeEnvironment.GetSystemVersion)

        ' Adds one row for each assembly this assembly references, showing its name and full
        ' version.
        Dim ref() As AssemblyName = Assembly.GetExecutingAssembly.GetReferencedAssemblies()
        For Each ifo In ref
            lvItem = ListView1.Items.Add(ifo.Name)
            lvItem.SubItems.Add(ifo.Version.ToString())
        Next

        '更新HostName / IP Address
        Dim strHostName As String
        Dim objIPHost As System.Net.IPHostEntry
        Dim arrIPAddresses() As System.Net.IPAddress
        Dim i As Integer
        ' Any failure in name resolution ends this section silently and keeps the rows already
        ' added.
        Try

            strHostName = System.Net.Dns.GetHostName.ToString()
            lvItem = ListView1.Items.Add("HostName")
            lvItem.SubItems.Add(strHostName)
            objIPHost = System.Net.Dns.GetHostByName(strHostName)
            arrIPAddresses = objIPHost.AddressList


            ' Addresses are numbered from 1, so the first entry in AddressList becomes the row "IP
            ' Address1".
            For i = 0 To arrIPAddresses.Length - 1
                lvItem = ListView1.Items.Add("IP Address" & i + 1)
                lvItem.SubItems.Add(arrIPAddresses(i).ToString())
            Next

        Catch ex As Exception

            ' Error
        End Try

        ' Showing the form and pumping messages lets the filled list paint before the fade-in and
        ' before the blocking web request below.
        Me.Visible = True
        System.Windows.Forms.Application.DoEvents()
        For i = 0 To 100 Step i + 1
            Me.Opacity = i / 100
        Next

        '得到外部IP
        Try
            Dim myHttpWebRequest As WebRequest
            myHttpWebRequest = WebRequest.Create(New Uri("http://checkip.dyndns.org/"))
            ' Sets the 'Timeout' property of 'myHttpWebRequest' to 3 seconds.
            myHttpWebRequest.Timeout = 3000
            ' Add the 'No-Cache' directive in the header.
            myHttpWebRequest.Headers.Add("Pragma", "no-cache")
            ' Add the 'No-Cache' directive in the header.
            myHttpWebRequest.Headers.Add("Cache-Control", "no-cache")
            ' Mark the content as already expired.
            myHttpWebRequest.Headers.Add("Expires", "Tue, 01 Jan 1980 1:00:00 GMT")
            ' Assign the response object of 'myHttpWebRequest' to a
            ' 'WebResponse' variable.
            Dim myWebResponse As WebResponse = Nothing
            Dim response As System.IO.StreamReader = Nothing
            ' The Finally block closes the reader and response even if reading or parsing fails,
            ' and the outer Catch then swallows the error so no External IP row appears.
            Try
                myWebResponse = myHttpWebRequest.GetResponse()
                response = New System.IO.StreamReader(myWebResponse.GetResponseStream())
                Dim responseFromServer As String = response.ReadToEnd()
                ' The address starts 9 characters after "Address:", past the colon and a space,
                ' and ends before the first "<br>". If "Address:" is at position 10 and "<br>" at
                ' 30, Mid takes 11 characters from position 19 and Trim strips the padding.
                Dim OuterIpStartPos As Integer = InStr(responseFromServer, "<br>")
                Dim OuterIpEndPos As Integer = InStr(responseFromServer, "Address:") + 9
                Dim OuterIpLen As Integer = OuterIpStartPos - OuterIpEndPos
                lvItem = ListView1.Items.Add("External IP")
                lvItem.SubItems.Add(Trim(Mid(responseFromServer, OuterIpEndPos, OuterIpLen)))
            Finally
                If Not response Is Nothing Then response.Close()
                If Not myWebResponse Is Nothing Then myWebResponse.Close()
            End Try
        Catch ex As Exception

            ' Error
        End Try

    End Sub

    Private Sub About_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

    End Sub

    ''' <summary>
    ''' Clicking the form background closes it, which runs the fade-out in OnClosing.
    ''' </summary>
    Private Sub About_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Click
        Me.Close()
    End Sub

    Private Sub lblEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblEmail.Click
        Process.Start("mailto:author@mail.example")
    End Sub

    Private Sub About_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragEnter
        ' Only file drops get the Copy effect, so DragDrop is raised only for file lists.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then e.Effect = DragDropEffects.Copy _
         Else e.Effect = DragDropEffects.None
    End Sub

    ''' <summary>
    ''' Each dropped path is opened read-only with a 1 KB buffer, and its CRC-32 is appended as
    ''' eight hex digits, so 255 becomes "000000FF, ". A file that cannot be read adds nothing.
    ''' </summary>
    Private Sub About_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragDrop
        Dim ifo As New Crc32Calculator
        Dim sFile As Array
        Dim value As Integer = 0
        sFile = e.Data.GetData(DataFormats.FileDrop)
        CrcLabel.Text = ""
        For i = 0 To sFile.Length - 1
            value = 0
            Try
                Dim fs As FileStream = New FileStream(sFile.GetValue(i).ToString, FileMode.Open, FileAccess.Read, FileShare.Read, 1024)
                Try
                    value = ifo.GetCrc32(fs)
                Finally
                    fs.Close()
                End Try
                CrcLabel.Text = CrcLabel.Text & String.Format("{0:X8}", value) & ", "
            Catch ex As Exception

                ' Error
            End Try
        Next
        ' Trim removes the trailing space and TrimEnd removes the last comma, leaving for example
        ' "A1B2C3D4, 000000FF".
        CrcLabel.Text = CrcLabel.Text.Trim().TrimEnd(New Char() {","c})

    End Sub

    Private Sub lblWeb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblWeb.Click
        Process.Start("http://www.homepage.example/")
    End Sub

    Private Sub Label3_DoubleClick(sender As System.Object, e As System.EventArgs) Handles Label3.DoubleClick
        Try
            ' Launches the system information tool, and a failure to start it is ignored.
            Process.Start("MSInfo32.exe")
        Catch
        End Try

    End Sub

End Class
