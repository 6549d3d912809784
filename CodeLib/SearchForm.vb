''' <summary>
''' Shows a modal search dialog that collects a search expression, the fields to search, a
''' created-date interval and the databases to search, and hands the results back through objects
''' the caller supplies. The caller sets _hashSearchFields, _arrSearchDB and _cbSearch before
''' ShowSearchDialog, because the Load handler fills the dialog from them. Checkbox changes write
''' straight into the shared hashtable, and btnFind_Click narrows the shared database list to the
''' checked entries and adds the expression to the caller's combo box history. The Closing handler
''' uses the finished flag to tell a completed search from a cancelled one, then saves the options
''' to the registry for the next session.
''' </summary>
Public Class SearchForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Shared with the caller: on entry it holds every candidate database, and after a completed
    ''' search it holds only the ones left checked.
    ''' </summary>
    Private m_arrSearchDB As ArrayList
    ''' <summary>
    ''' Shared with the caller and keyed by field name; each checkbox's Tag must match one of these
    ''' keys for cbSearchField_CheckedChanged to update the right entry.
    ''' </summary>
    Private m_hashSearchFields As Hashtable
    Private lvSearch As System.Windows.Forms.ListView
    ''' <summary>
    ''' The caller's own combo box, kept so a completed search can update its history and text.
    ''' </summary>
    Private cbSearch As UtilityLibrary.WinControls.TextComboBox
    ''' <summary>
    ''' Set only by btnFind_Click; the Closing handler reads it to tell a completed search from a
    ''' cancelled one.
    ''' </summary>
    Private finished As Boolean

    Private Sub SearchForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'restore the search options of the last session
        _hashSearchFields.Add("Description", True)
        Me.cbDescription.Checked = True
        _hashSearchFields.Add("Notes", True)
        ' Setting Checked raises CheckedChanged, which overwrites the default just added with the
        ' restored value.
        Me.cbNotes.Checked = CBool(GetSetting(LibraryConfig.Passphrase, "Search", "Notes", "True"))
        _hashSearchFields.Add("Code", False)
        Me.cbCode.Checked = CBool(GetSetting(LibraryConfig.Passphrase, "Search", "Code", "False"))
        _hashSearchFields.Add("File", False)
        Me.cbFile.Checked = CBool(GetSetting(LibraryConfig.Passphrase, "Search", "File", "False"))
        _hashSearchFields.Add("Web", False)
        Me.cbWeb.Checked = CBool(GetSetting(LibraryConfig.Passphrase, "Search", "Web", "False"))
        _hashSearchFields.Add("Whole", False)
        Me.cbWhole.Checked = CBool(GetSetting(LibraryConfig.Passphrase, "Search", "Whole", "False"))
        _hashSearchFields.Add("Create", False)
        Me.cbCreate.Checked = CBool(GetSetting(LibraryConfig.Passphrase, "Search", "Create", "False"))
        _hashSearchFields.Add("DateTimePicker1", Now.Date)
        ' CDate parses the stored text with the current culture, the same culture CStr used when
        ' the value was saved.
        Me.DateTimePicker1.Value = CDate(GetSetting(LibraryConfig.Passphrase, "Search", "DateTimePicker1", Now.Date.ToString()))
        _hashSearchFields.Add("DateTimePicker2", Now.Date)
        Me.DateTimePicker2.Value = CDate(GetSetting(LibraryConfig.Passphrase, "Search", "DateTimePicker2", Now.Date.ToString()))

        'list the databases where the expression can be found
        Me.CheckedListBox1.Items.Clear()
        ' Every database is offered checked, so a search covers all of them unless the user
        ' unchecks some.
        For Each strDB As String In Me.m_arrSearchDB
            Me.CheckedListBox1.Items.Add(strDB, True)
        Next

        If Me.tcbSearch.Text = "" Then
            Me.btnFind.Enabled = False
        Else
            Me.btnFind.Enabled = True
        End If
    End Sub

    Private Sub SearchForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' On a cancelled close the text is cleared so ShowSearchDialog returns an empty string,
        ' and the start date is clamped so an inverted interval is never saved.
        If Me.finished Then
            _hashSearchFields("Whole") = Me.cbWhole.Checked
            If Me.cbCreate.Checked Then
                _hashSearchFields("DateTimePicker1") = Me.DateTimePicker1.Value
                _hashSearchFields("DateTimePicker2") = Me.DateTimePicker2.Value
            End If
        Else
            Me.tcbSearch.Text = ""
            If Me.DateTimePicker1.Value > Me.DateTimePicker2.Value Then
                Me.DateTimePicker1.Value = Me.DateTimePicker2.Value
            End If
        End If

        'keep the search options for the next session
        SaveSetting(LibraryConfig.Passphrase, "Search", "Notes", CStr(Me.cbNotes.Checked))
        SaveSetting(LibraryConfig.Passphrase, "Search", "Code", CStr(Me.cbCode.Checked))
        SaveSetting(LibraryConfig.Passphrase, "Search", "File", CStr(Me.cbFile.Checked))
        SaveSetting(LibraryConfig.Passphrase, "Search", "Web", CStr(Me.cbWeb.Checked))
        SaveSetting(LibraryConfig.Passphrase, "Search", "Whole", CStr(Me.cbWhole.Checked))
        SaveSetting(LibraryConfig.Passphrase, "Search", "Create", CStr(Me.cbCreate.Checked))
        SaveSetting(LibraryConfig.Passphrase, "Search", "DateTimePicker1", CStr(Me.DateTimePicker1.Value))
        SaveSetting(LibraryConfig.Passphrase, "Search", "DateTimePicker2", CStr(Me.DateTimePicker2.Value))
    End Sub

    Public Property _hashSearchFields() As Hashtable
        Get
            Return Me.m_hashSearchFields
        End Get
        Set(ByVal Value As Hashtable)
            Me.m_hashSearchFields = Value
        End Set
    End Property

    Public Property _arrSearchDB() As ArrayList
        Get
            Return Me.m_arrSearchDB
        End Get
        Set(ByVal Value As ArrayList)
            Me.m_arrSearchDB = Value
        End Set
    End Property

    Public WriteOnly Property _cbSearch() As UtilityLibrary.WinControls.TextComboBox
        Set(ByVal Value As UtilityLibrary.WinControls.TextComboBox)
            ' Builds a fresh combo box with copies of the caller's items, so typing here does not
            ' change the caller's control until a search completes. Because tcbSearch is declared
            ' WithEvents, assigning it moves the TextChanged and KeyDown handlers to the new
            ' instance.
            tcbSearch = New UtilityLibrary.WinControls.TextComboBox
            Dim strTemp As String = ""
            ' Each item is cast to String, so the caller's combo box must hold only strings.
            For Each strTemp In Value.Items
                tcbSearch.Items.Add(strTemp.ToString)
            Next
            tcbSearch.SetFontHeight(12)
            tcbSearch.Font = New Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            tcbSearch.Location = New System.Drawing.Point(80, 8)
            tcbSearch.Name = "tcbSearch"
            tcbSearch.Size = New System.Drawing.Size(205, 20)
            tcbSearch.TabIndex = 0
            tcbSearch.ToolBarUse = False
            Me.Controls.Add(tcbSearch)
            cbSearch = Value
            Me.tcbSearch.Text = Me.cbSearch.Text
        End Set
    End Property

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click

        'check the time search filter
        Dim starttime As DateTime = Me.DateTimePicker1.Value
        Dim finishtime As DateTime = Me.DateTimePicker2.Value

        If starttime > finishtime Then
            MessageBox.Show("The interval for the Created Date filter is not valid", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' IsLoaded is reset on every exit path so the next Enter key press in tcbSearch is
            ' handled again.
            LibraryConfig.IsLoaded = False
            Return
        End If

        'do not add an empty text as string for searching
        If Me.tcbSearch.Text.Trim = "" Then
            ' A blank expression still closes the dialog as finished, but it leaves the history
            ' and the database list untouched.
            GoTo finish
        End If

        'add the current string to the history of strings
        With Me.cbSearch.Items
            Dim intIndex As Integer = .IndexOf(Me.tcbSearch.Text.Trim)
            ' New expressions go to the top of the history. Example: with history "foo","bar",
            ' searching "baz" gives "baz","foo","bar", while searching "bar" leaves the order
            ' unchanged.
            If intIndex = -1 Then .Insert(0, Me.tcbSearch.Text.Trim)

            'if the string already exists dont do anything with it, leave it as it is
        End With

        'complete the combo box with the current text
        Me.cbSearch.Text = Me.tcbSearch.Text.Trim

        'add the databases where the user wants to find the expression
        Me.m_arrSearchDB.Clear()
        For intI As Integer = 0 To Me.CheckedListBox1.CheckedItems.Count - 1
            Me.m_arrSearchDB.Add(Me.CheckedListBox1.CheckedItems.Item(intI))
        Next

finish:
        LibraryConfig.IsLoaded = False
        Me.finished = True
        Me.Close()

    End Sub

    Private Sub tcbSearch_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcbSearch.TextChanged
        LibraryConfig.AutoCompleteText(Me.tcbSearch)
        If Me.tcbSearch.Text = "" Then
            Me.btnFind.Enabled = False
        Else
            Me.btnFind.Enabled = True
        End If
    End Sub

    Private Sub tcbSearch_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tcbSearch.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' IsLoaded acts as a guard: it is set here and cleared by btnFind_Click on every
                ' path, so a repeated Enter is swallowed while a search is already being handled.
                Dim shouldIReturn As Boolean = LibraryConfig.IsLoaded

                If shouldIReturn Then
                    e.Handled = True
                    Return
                Else
                    LibraryConfig.IsLoaded = True
                End If
                'do not close the mse, simply replicate the text and search
                Me.tcbSearch.Text = Me.tcbSearch.Text.Trim
                ' The event arguments are passed as Nothing, which works only because
                ' btnFind_Click does not read them.
                btnFind_Click(Me, Nothing)
        End Select
    End Sub

    Public Function ShowSearchDialog() As String

        Me.ShowDialog()
        ' Returns an empty string when the dialog was closed without finishing, because the
        ' Closing handler clears the text in that case.
        Return Me.tcbSearch.Text

    End Function

    Private Sub cbSearchField_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbWhole.CheckedChanged, cbNotes.CheckedChanged, cbFile.CheckedChanged, cbDescription.CheckedChanged, cbCode.CheckedChanged, cbWeb.CheckedChanged, cbCreate.CheckedChanged
        ' The checkbox's Tag names the hashtable key, so one handler serves all seven checkboxes.
        _hashSearchFields(DirectCast(sender, CheckBox).Tag.ToString) = DirectCast(sender, CheckBox).Checked

    End Sub
End Class
