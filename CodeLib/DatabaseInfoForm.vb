' Shows a borderless info window listing facts about the file at LibraryConfig.DatabaseFile,
' filled into ListView1 on load. The caller must assign _curNodeKeys before the form loads,
' because the node count is read from it. The form is built fully transparent, fades in once the
' list is filled, and fades out when it closes. A click anywhere on the form closes it.
Imports System.IO
Public Class DatabaseInfoForm
    Private curNodeKeys As Microsoft.VisualBasic.Collection
    Private mainForm As Form
    Private winver As String
    Private temp As String
    Private sysVar As String
    Private pfadVar As String

    Public Sub New()
        MyBase.New()
        ' Captures the form that was active at construction time.
        Me.mainForm = Form.ActiveForm
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        Me.Opacity = 0
    End Sub

    Public Property _curNodeKeys() As Microsoft.VisualBasic.Collection
        Get
            Return Me.curNodeKeys
        End Get
        Set(ByVal Value As Microsoft.VisualBasic.Collection)
            Me.curNodeKeys = Value
        End Set
    End Property
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        MyBase.OnClosing(e)
        Dim time As Integer
        ' Steps opacity from 1.0 down to 0.0 in 101 steps with no delay, so the fade lasts only as
        ' long as the loop takes to run.
        For time = 100 To 0 Step -1
            Me.Opacity = time / 100
        Next
    End Sub
    Private Sub About_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim fi As FileInfo
        Dim lv As ListViewItem
        ' When the file is missing, no rows are added, but the form still fades in with an empty
        ' list.
        If File.Exists(LibraryConfig.DatabaseFile) Then
            fi = New FileInfo(LibraryConfig.DatabaseFile)
            With Me.ListView1.Items
                lv = .Add("Path")
                lv.SubItems.Add(fi.DirectoryName)
                lv = Me.ListView1.Items.Add("Node Count")
                ' Shows one less than the collection size, so a collection holding 5 keys displays
                ' "4".
                lv.SubItems.Add((curNodeKeys.Count - 1).ToString)
                ' FormatNumber with 0 decimal places prints the byte length with digit grouping
                ' and no fraction.
                Me.ListView1.Items.Add("Size").SubItems.Add(FormatNumber(fi.Length, 0).ToString & " bytes")
                With Me.ListView1.Items.Add("Created").SubItems
                    ' HH is the 24-hour hour, so 14:05:09 shows as 14:05:09.
                    .Add((fi.CreationTime.ToString("yyyy/MM/dd HH:mm:ss")))
                End With
                With Me.ListView1.Items.Add("Modified").SubItems
                    .Add(fi.LastWriteTime.ToString("yyyy/MM/dd HH:mm:ss"))
                End With
                With Me.ListView1.Items.Add("Accessed").SubItems
                    .Add(fi.LastAccessTime.ToString("yyyy/MM/dd HH:mm:ss"))
                End With
                With Me.ListView1.Items.Add("Attributes (ReadOnly)").SubItems
                    ' The masked flag comparison gives a Boolean, which is added to the row as the
                    ' text "True" or "False".
                    .Add(((fi.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly))
                End With
                With Me.ListView1.Items.Add("Attributes (Hidde)").SubItems
                    .Add(((fi.Attributes And IO.FileAttributes.Hidden) = IO.FileAttributes.Hidden))
                End With
            End With
        End If
        Me.Visible = True
        Application.DoEvents()
        Dim time As Integer
        For time = 0 To 100
            Me.Opacity = time / 100
        Next
    End Sub
    Private Sub About_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        Me.Close()
    End Sub
End Class
