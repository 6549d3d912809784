Imports System.Data.SqlClient

''' <summary>
''' File > Open: lists the libraries registered in CodeTable, either all of them by name or the
''' recently opened ones by LastOpenTime, and returns the chosen names in RetVal. RetMode
''' tells the caller whether they are recent items (OpenMRUFile) or libraries (OpenDatabase).
''' </summary>
Partial Public Class ItemPickerDialog

    Public Enum PickerResult
        None
        OpenItem
        OpenDatabase
    End Enum

    Private _retVal As New ArrayList
    Private _retMode As PickerResult = PickerResult.None

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The chosen names, empty when the dialog was cancelled.
    ''' </summary>
    Public ReadOnly Property RetVal() As ArrayList
        Get
            Return _retVal
        End Get
    End Property

    Public ReadOnly Property RetMode() As PickerResult
        Get
            Return _retMode
        End Get
    End Property

    Private Sub ItemPickerDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FillList()
    End Sub

    Private Sub rbRecent_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbRecent.CheckedChanged, rbDatabases.CheckedChanged
        If CType(sender, RadioButton).Checked Then FillList()
    End Sub

    ''' <summary>
    ''' Libraries are listed by name; recent items are the ten most recently opened libraries.
    ''' </summary>
    Private Sub FillList()
        Dim sql As String
        If rbRecent.Checked Then
            sql = "SELECT TOP 10 TableName, CreateTime, LastOpenTime FROM [CodeTable] ORDER BY LastOpenTime DESC"
        Else
            sql = "SELECT TableName, CreateTime, LastOpenTime FROM [CodeTable] ORDER BY TableName"
        End If
        ListView1.BeginUpdate()
        ListView1.Items.Clear()
        Try
            LibraryConfig.Command = New SqlCommand(sql, LibraryConfig.Connection)
            LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader()
            While LibraryConfig.Reader.Read()
                Dim item As New ListViewItem(LibraryConfig.Reader("TableName").ToString(), 0)
                item.SubItems.Add(LibraryConfig.Reader("CreateTime").ToString())
                item.SubItems.Add(LibraryConfig.Reader("LastOpenTime").ToString())
                ListView1.Items.Add(item)
            End While
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Open", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If LibraryConfig.Reader IsNot Nothing Then LibraryConfig.Reader.Close()
            If LibraryConfig.Command IsNot Nothing Then LibraryConfig.Command.Dispose()
        End Try
        ListView1.EndUpdate()
        btnOK.Enabled = False
    End Sub

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        btnOK.Enabled = ListView1.SelectedItems.Count > 0
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click, ListView1.DoubleClick
        If ListView1.SelectedItems.Count = 0 Then Return
        _retVal.Clear()
        For Each item As ListViewItem In ListView1.SelectedItems
            _retVal.Add(item.Text)
        Next
        _retMode = CType(IIf(rbRecent.Checked, PickerResult.OpenItem, PickerResult.OpenDatabase), PickerResult)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
