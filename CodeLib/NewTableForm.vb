' Creates a named set of SQL Server tables from a dialog and registers the name in CodeTable.
' btnOK_Click checks CodeTable for the trimmed name and asks before replacing an existing entry.
' It then drops any old tables and the registry row, and creates the Items, Files, Pics, Web and
' Depend tables, their foreign keys and indexes. Finally it inserts the registry row. Every step
' runs through the shared LibraryConfig.Command and LibraryConfig.Connection, and callers read the
' accepted name from dbName after the form closes.
Imports System.Data.SqlClient

Partial Public Class NewTableForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Holds the accepted name; stays empty unless a valid name was entered and OK ran.
    ''' </summary>
    Private _sDBName As String
    ''' <summary>
    ''' Set as soon as a valid name passes the check, so it still holds the name if the user then
    ''' declines to replace an existing table.
    ''' </summary>
    Public ReadOnly Property dbName() As String
        Get
            Return _sDBName
        End Get
    End Property

    Private Sub frmNewDB_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Resets the name on each load so a reused form does not report an earlier result.
        _sDBName = ""

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' The trimmed text is the suffix for every table and constraint name; for "Demo" the
        ' tables become ItemsDemo, FilesDemo, PicsDemo, WebDemo and DependDemo.
        Dim sNewName As String = TextBox1.Text.Trim
        Dim result As System.Windows.Forms.DialogResult
        Dim sEmpty As String = ""

        ' A "]" would end the bracketed identifiers built below, so such names are skipped like
        ' empty ones and the form just closes with dbName still empty.
        If sNewName <> sEmpty AndAlso sNewName.IndexOf("]"c) < 0 Then        'continue if NewDB Name is not empty
            Dim sCmdQuery As String

            _sDBName = TextBox1.Text.Trim

            'test if the provided DBName already exists
            '    else, continue with the create new DB process
            LibraryConfig.Command = New SqlCommand("SELECT bCheck FROM [CodeTable] WHERE TableName = @TableName", LibraryConfig.Connection)
            ' The name is passed as a parameter here, but it is concatenated into the DDL
            ' statements below because identifiers cannot be parameters.
            LibraryConfig.Command.Parameters.Add(New SqlParameter("@TableName", _sDBName))

            ' ExecuteScalar gives Nothing only when no row matches; a matching row whose bCheck is
            ' NULL returns DBNull, which still counts as existing.
            If LibraryConfig.Command.ExecuteScalar IsNot Nothing Then
                'we have a problem houston '
                result = System.Windows.Forms.MessageBox.Show(_sDBName & " table already exists." & vbCrLf & " Do you want to replace it?", "Message!", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2)

                ' Button2 (No) is the default, so pressing Enter in the box declines the
                ' replacement.
                If result = DialogResult.No Then

                    'need to close frmNewDB
                    Me.Close()
                    Exit Sub   'non-continue
                End If

            End If

            ' These drops run whether or not the name was registered, and each error is swallowed
            ' so a missing table does not stop the rebuild. The four child tables go first because
            ' their foreign keys reference Items, which cannot be dropped while they exist.
            Try      'try to delete FilesTable
                LibraryConfig.Command = New SqlCommand("DROP TABLE [Files" & _sDBName & "]", LibraryConfig.Connection)
                LibraryConfig.Command.ExecuteNonQuery()
            Catch e2 As Exception
            Finally
                LibraryConfig.Command.Dispose()
            End Try

            Try      'try to delete PicsTable
                LibraryConfig.Command = New SqlCommand("DROP TABLE [Pics" & _sDBName & "]", LibraryConfig.Connection)
                LibraryConfig.Command.ExecuteNonQuery()
            Catch e3 As Exception
            Finally
                LibraryConfig.Command.Dispose()
            End Try

            Try      'try to delete Web
                LibraryConfig.Command = New SqlCommand("DROP TABLE [Web" & _sDBName & "]", LibraryConfig.Connection)
                LibraryConfig.Command.ExecuteNonQuery()
            Catch e3 As Exception
            Finally
                LibraryConfig.Command.Dispose()
            End Try

            Try    'try to delete Depend table
                LibraryConfig.Command = New SqlCommand("DROP TABLE [Depend" & _sDBName & "]", LibraryConfig.Connection)
                LibraryConfig.Command.ExecuteNonQuery()
            Catch e4 As Exception
            Finally
                LibraryConfig.Command.Dispose()
            End Try

            Try      'try to delete Items table
                ' Unlike the other drops, this one catches only SqlException, so any other error
                ' leaves the handler.
                LibraryConfig.Command = New SqlCommand("DROP TABLE [Items" & _sDBName & "]", LibraryConfig.Connection)
                LibraryConfig.Command.ExecuteNonQuery()
            Catch e5 As SqlException
            Finally
                LibraryConfig.Command.Dispose()
            End Try

            Try      'try to delete a entry in the CodeTable
                ' Clears the old registry row so the insert at the end does not leave a duplicate.
                LibraryConfig.Command = New SqlCommand("DELETE FROM [CodeTable] WHERE TableName = @TableName", LibraryConfig.Connection)
                LibraryConfig.Command.Parameters.Add(New SqlParameter("@TableName", _sDBName))
                LibraryConfig.Command.ExecuteNonQuery()
            Catch e6 As Exception
            Finally
                LibraryConfig.Command.Dispose()
            End Try


            'add a table
            sCmdQuery = "CREATE TABLE [Items" & _sDBName & "] ([ID] [int] IDENTITY (1, 1) NOT NULL PRIMARY KEY ,[Description] [nvarchar] (255) COLLATE Chinese_Taiwan_Stroke_CI_AS NOT NULL ,[Code] [ntext] COLLATE Chinese_Taiwan_Stroke_CI_AS NULL ,[bChild] [bit] NOT NULL DEFAULT 1,[iSort] [int] NOT NULL ,[ParentID] [int] NOT NULL ,[Notes] [ntext] COLLATE Chinese_Taiwan_Stroke_CI_AS NULL ,[NotesText] [ntext] COLLATE Chinese_Taiwan_Stroke_CI_AS NULL ,[Bookmark] [bit] NOT NULL DEFAULT 0 ,[DateAdded] [datetime] NOT NULL DEFAULT GETDATE() ,[Syntax] [int] NOT NULL DEFAULT 2) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]"
            ' From here on, nothing is wrapped in Try. A failed step leaves the tables already
            ' created in place and the name unregistered, and the exception propagates out of the
            ' click handler.
            LibraryConfig.Command = New SqlCommand(sCmdQuery, LibraryConfig.Connection)
            LibraryConfig.Command.ExecuteNonQuery()
            LibraryConfig.Command.Dispose()

            'add a files table
            sCmdQuery = "CREATE TABLE [Files" & _sDBName & "] ([ID] [int] IDENTITY (1, 1) NOT NULL PRIMARY KEY ,[CodeID] [int] NOT NULL ,[Description] [nvarchar] (255) COLLATE Chinese_Taiwan_Stroke_CI_AS NULL ,[File] [image] NULL ,[OrigDateTime] [datetime] NULL ,[DateAdded] [datetime] NULL DEFAULT GETDATE(),[Size] [int] NULL) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]"
            ' Items must exist before this point, because the foreign keys added below reference
            ' its ID column.
            LibraryConfig.Command = New SqlCommand(sCmdQuery, LibraryConfig.Connection)
            LibraryConfig.Command.ExecuteNonQuery()
            LibraryConfig.Command.Dispose()

            'add Pics table
            sCmdQuery = "CREATE TABLE [Pics" & _sDBName & "] ([ID] [int] IDENTITY (1, 1) NOT NULL PRIMARY KEY ,[CodeID] [int] NOT NULL ,[Description] [nvarchar] (255) COLLATE Chinese_Taiwan_Stroke_CI_AS NULL ,[File] [image] NULL) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]"
            LibraryConfig.Command = New SqlCommand(sCmdQuery, LibraryConfig.Connection)
            LibraryConfig.Command.ExecuteNonQuery()
            LibraryConfig.Command.Dispose()

            'add web table
            sCmdQuery = "CREATE TABLE [Web" & _sDBName & "] ([CodeID] [int] NOT NULL PRIMARY KEY ,[Description] [nvarchar] (255) COLLATE Chinese_Taiwan_Stroke_CI_AS NULL ,[File] [image] NOT NULL ,[TextBody] [ntext] COLLATE Chinese_Taiwan_Stroke_CI_AS NULL) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]"
            ' CodeID is the primary key here, allowing at most one Web row per item, whereas Files
            ' and Pics allow many per item.
            LibraryConfig.Command = New SqlCommand(sCmdQuery, LibraryConfig.Connection)
            LibraryConfig.Command.ExecuteNonQuery()
            LibraryConfig.Command.Dispose()

            'add Depend table
            sCmdQuery = "CREATE TABLE [Depend" & _sDBName & "] ([CodeID] [int] NOT NULL ,[DepCodeID] [int] NOT NULL , CONSTRAINT [PK_Depend" & _sDBName & "] PRIMARY KEY (CodeID, DepCodeID)) ON [PRIMARY]"
            LibraryConfig.Command = New SqlCommand(sCmdQuery, LibraryConfig.Connection)
            LibraryConfig.Command.ExecuteNonQuery()
            LibraryConfig.Command.Dispose()

            ' Cascading delete means removing an Items row also removes its Files, Pics, Web and
            ' Depend rows. The constraint name repeats the suffix, for example
            ' FK_FilesDemo_ItemsDemo, because constraint names must be unique across the schema.
            sCmdQuery = "ALTER TABLE [Files" & _sDBName & "] ADD CONSTRAINT [FK_Files" & _sDBName & "_Items" & _sDBName & "] FOREIGN KEY(CodeID) REFERENCES [Items" & _sDBName & "] ([ID]) ON UPDATE CASCADE ON DELETE CASCADE"
            LibraryConfig.Command = New SqlCommand(sCmdQuery, LibraryConfig.Connection)
            LibraryConfig.Command.ExecuteNonQuery()
            LibraryConfig.Command.Dispose()

            sCmdQuery = "ALTER TABLE [Pics" & _sDBName & "] ADD CONSTRAINT [FK_Pics" & _sDBName & "_Items" & _sDBName & "] FOREIGN KEY(CodeID) REFERENCES [Items" & _sDBName & "] ([ID]) ON UPDATE CASCADE ON DELETE CASCADE"
            LibraryConfig.Command = New SqlCommand(sCmdQuery, LibraryConfig.Connection)
            LibraryConfig.Command.ExecuteNonQuery()
            LibraryConfig.Command.Dispose()

            sCmdQuery = "ALTER TABLE [Web" & _sDBName & "] ADD CONSTRAINT [FK_Web" & _sDBName & "_Items" & _sDBName & "] FOREIGN KEY(CodeID) REFERENCES [Items" & _sDBName & "] ([ID]) ON UPDATE CASCADE ON DELETE CASCADE"
            LibraryConfig.Command = New SqlCommand(sCmdQuery, LibraryConfig.Connection)
            LibraryConfig.Command.ExecuteNonQuery()
            LibraryConfig.Command.Dispose()

            ' Only CodeID is tied to Items; DepCodeID has no foreign key.
            sCmdQuery = "ALTER TABLE [Depend" & _sDBName & "] ADD CONSTRAINT [FK_Depend" & _sDBName & "_Items" & _sDBName & "] FOREIGN KEY(CodeID) REFERENCES [Items" & _sDBName & "] ([ID]) ON UPDATE CASCADE ON DELETE CASCADE"
            LibraryConfig.Command = New SqlCommand(sCmdQuery, LibraryConfig.Connection)
            LibraryConfig.Command.ExecuteNonQuery()
            LibraryConfig.Command.Dispose()

            ' Index names also carry the suffix so each table set gets its own.
            sCmdQuery = "CREATE INDEX [Items" & _sDBName & "_iSort] ON [Items" & _sDBName & "] (iSort)"
            LibraryConfig.Command = New SqlCommand(sCmdQuery, LibraryConfig.Connection)
            LibraryConfig.Command.ExecuteNonQuery()
            LibraryConfig.Command.Dispose()

            sCmdQuery = "CREATE INDEX [Items" & _sDBName & "_DateAdded] ON [Items" & _sDBName & "] (DateAdded DESC)"
            LibraryConfig.Command = New SqlCommand(sCmdQuery, LibraryConfig.Connection)
            LibraryConfig.Command.ExecuteNonQuery()
            LibraryConfig.Command.Dispose()

            ' Registering comes last, so a name appears in CodeTable only after its whole table
            ' set was built.
            sCmdQuery = "INSERT INTO CodeTable (TableName) VALUES (@TableName)"
            LibraryConfig.Command = New SqlCommand(sCmdQuery, LibraryConfig.Connection)
            LibraryConfig.Command.Parameters.Add(New SqlParameter("@TableName", _sDBName))
            LibraryConfig.Command.ExecuteNonQuery()
            LibraryConfig.Command.Dispose()

        End If

        'need to close frmNewDB
        Me.Close()

    End Sub

    Private Sub TextBox1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyUp
        ' Keeps OK disabled while the box holds only spaces.
        If TextBox1.Text.Trim.Length > 0 Then
            btnOK.Enabled = True
        Else
            btnOK.Enabled = False
        End If

        Select Case e.KeyCode
            Case Keys.Enter
                ' Calls the handler directly, bypassing the Enabled state. Enter on blank text
                ' therefore reaches the empty-name branch and just closes the form.
                btnOK_Click(Me, New EventArgs)
        End Select

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Closes without touching _sDBName, so dbName remains empty after a cancel.
        Me.Close()
    End Sub

End Class
