' Creates or edits a named SQL Server connection profile stored as an item element under
' /CodeLib/ConnectionProfileList in the shared LibraryConfig XML document. The parameterless
' constructor starts in Creating mode with default server and login values. The name-taking
' constructor loads the matching item into the fields and switches to Editing mode. On load the
' server list is filled from SQLDMO registered servers; Test opens a connection to master, and OK
' checks the name, writes the item with its password encrypted using AppLabel, and saves the
' document to ConfigPath.
#Region "Imports directives"

Imports System.Data.SqlClient

#End Region


Public Class ConnectionDialog

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Used for a new profile: the profile name starts empty and the mode is Creating, so OK
    ''' rejects a name that is already stored.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        txtServer.Text = "(local)"
        txtLogin.Text = "sa"
        m_et = ProfileMode.Creating
    End Sub

    ''' <summary>
    ''' Looks up the item by ProfileName and copies its fields into the controls, leaving the form
    ''' in Editing mode whether or not a match was found.
    ''' </summary>
    Public Sub New(ByVal ProfileName As String)

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        '***************
        '** Windows Type Read Dom
        LibraryConfig.ConfigNodes = LibraryConfig.ConfigNode.SelectNodes("/CodeLib/ConnectionProfileList/item[@name=" & LibraryConfig.XPathLiteral(ProfileName) & "]")
        ' Only the first matching item is read; the name goes through XPathLiteral before being
        ' placed inside the predicate.
        If LibraryConfig.ConfigNodes.Count > 0 Then

            '** Display Xml Contenent
            txtProfile.Text = LibraryConfig.ConfigNodes(0).Attributes("name").InnerText

            ' UseTrusted holds the text CStr wrote on save ("True"/"False"); a change in rbWindows
            ' raises CheckedChanged, which sets whether the login fields are enabled.
            rbWindows.Checked = CBool(LibraryConfig.ConfigNodes(0).Item("UseTrusted").InnerText)
            txtServer.Text = LibraryConfig.ConfigNodes(0).Item("ServerName").InnerText
            txtLogin.Text = LibraryConfig.ConfigNodes(0).Item("UserName").InnerText
            ' Reverses the EncryptString call in btnOK_Click, using the same AppLabel key.
            txtPassword.Text = LibraryConfig.DecryptString(LibraryConfig.ConfigNodes(0).Item("Password").InnerText, LibraryConfig.AppLabel)

        Else
            ' With no stored item the name box stays empty and disabled, and the load handler then
            ' disables OK because the name is blank.
            txtProfile.Enabled = False
        End If

        ' Edit mode makes a save overwrite the item opened here (found by this name, also when
        ' renamed) instead of rejecting the name as a duplicate.
        m_et = ProfileMode.Editing
        m_ProfileName = ProfileName

    End Sub

#End Region

#Region "Variables"

    Public Enum ProfileMode As Integer
        Editing = 0
        Creating = 1
    End Enum
    ''' <summary>
    ''' Creating rejects an existing name on save; Editing overwrites the item it opened and rejects
    ''' a new name that another item has.
    ''' </summary>
    Private m_et As ProfileMode
    ''' <summary>
    ''' Holds the name the dialog was opened with; btnOK_Click replaces it with the saved name, so
    ''' callers read the final name through ProfileName.
    ''' </summary>
    Private m_ProfileName As String

#End Region

#Region "Properties"

    Public Property ProfileName() As String
        Get
            Return m_ProfileName
        End Get
        Set(ByVal value As String)
            m_ProfileName = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Handles both radio buttons. Disabled login fields keep their text, and OK still saves it.
    ''' The Else branch forces rbSQL on, so clearing rbWindows from code selects SQL authentication.
    ''' </summary>
    Private Sub CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbWindows.CheckedChanged, rbSQL.CheckedChanged
        If rbWindows.Checked Then
            txtLogin.Enabled = False
            txtPassword.Enabled = False
        Else
            txtLogin.Enabled = True
            txtPassword.Enabled = True
            rbSQL.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' A server of only spaces counts as blank and disables both Test and OK. This handler enables
    ''' OK without checking the profile name, so whichever text handler ran last decides OK's state.
    ''' </summary>
    Private Sub txtServer_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtServer.TextChanged
        If txtServer.Text.Trim = "" Then
            btnTest.Enabled = False
            btnOK.Enabled = False
        Else
            btnTest.Enabled = True
            btnOK.Enabled = True
        End If
    End Sub

    Private Sub txtProfile_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtProfile.TextChanged
        Select Case txtProfile.Text.Trim()
            Case ""
                btnOK.Enabled = False
            Case Else
                btnOK.Enabled = True
        End Select

    End Sub

    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click
        Dim cn As SqlConnection = Nothing
        Dim sTest As String
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Try
            Dim builder As New SqlConnectionStringBuilder()
            ' The builder escapes server, login and password values that contain separators. Open
            ' gets 10 seconds against master before it fails.
            builder.InitialCatalog = "Master"
            builder.ConnectTimeout = 10
            builder.DataSource = txtServer.Text
            If rbWindows.Checked Then
                builder.IntegratedSecurity = True
                ' Under integrated security no user ID or password is put into the string.
                builder.PersistSecurityInfo = False
            Else
                builder.UserID = txtLogin.Text
                builder.Password = txtPassword.Text
            End If
            sTest = builder.ConnectionString

            cn = New SqlConnection(sTest)
            cn.Open()

            MessageBox.Show("TESTS COMPLETED SUCCESSFULLY!", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch Err As Exception
            MessageBox.Show(Err.Message.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Runs after both success and failure. cn is Nothing if the failure came before the
        ' connection was constructed.
        If Not cn Is Nothing Then
            cn.Close()
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Saves the form into the XML document and writes it to disk. Setting DialogResult to None on
    ''' a rejected name keeps the form open.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        '***************
        '** Windows Type Read Dom

        Dim sName As String = txtProfile.Text.Trim
        Dim sLookup As String = sName
        ' In Editing mode the item is found by the name it was opened with, so a rename still
        ' updates that same item.
        If m_et = ProfileMode.Editing Then sLookup = m_ProfileName
        ' Example: editing "Dev" renamed to "Prod" while another item named "Prod" exists is
        ' rejected. Keeping the name "Dev" skips this check.
        If m_et = ProfileMode.Editing AndAlso sName <> m_ProfileName AndAlso LibraryConfig.ConfigNode.SelectNodes("/CodeLib/ConnectionProfileList/item[@name=" & LibraryConfig.XPathLiteral(sName) & "]").Count > 0 Then
            MessageBox.Show("This Profile Name is exist!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If
        LibraryConfig.ConfigNodes = LibraryConfig.ConfigNode.SelectNodes("/CodeLib/ConnectionProfileList/item[@name=" & LibraryConfig.XPathLiteral(sLookup) & "]")
        ' Creating mode refuses an existing name. Editing mode overwrites the found item's name
        ' and child elements in place.
        If LibraryConfig.ConfigNodes.Count > 0 Then
            If m_et = ProfileMode.Creating Then
                MessageBox.Show("This Profile Name is exist!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.DialogResult = DialogResult.None
                Exit Sub
            Else
                LibraryConfig.ConfigNodes(0).Attributes("name").InnerText = sName

                '*** Windows authentication
                LibraryConfig.ConfigNodes(0).Item("UseTrusted").InnerText = CStr(rbWindows.Checked)

                '*** UserName
                LibraryConfig.ConfigNodes(0).Item("UserName").InnerText = txtLogin.Text

                '*** Windows password
                LibraryConfig.ConfigNodes(0).Item("Password").InnerText = LibraryConfig.EncryptString(txtPassword.Text, LibraryConfig.AppLabel)

                '*** Server Name
                LibraryConfig.ConfigNodes(0).Item("ServerName").InnerText = txtServer.Text
            End If
        Else

            ' No item matched, so a new one is appended. The ConnectionProfileList element is
            ' created under ConfigNode first if it is missing, then selected again so that
            ' ConfigNodes(0) points at it.
            LibraryConfig.ConfigNodes = LibraryConfig.ConfigNode.SelectNodes("/CodeLib/ConnectionProfileList")
            If LibraryConfig.ConfigNodes.Count = 0 Then
                LibraryConfig.ConfigElement = LibraryConfig.ConfigDocument.CreateElement("ConnectionProfileList")
                LibraryConfig.ConfigNode.AppendChild(LibraryConfig.ConfigElement)
                LibraryConfig.ConfigNodes = LibraryConfig.ConfigNode.SelectNodes("/CodeLib/ConnectionProfileList")
            End If

            '*** ConnectionProfile

            LibraryConfig.ConfigElement = LibraryConfig.ConfigDocument.CreateElement("item")
            LibraryConfig.ConfigAttribute = LibraryConfig.ConfigDocument.CreateAttribute("name")
            LibraryConfig.ConfigAttribute.Value = sName
            LibraryConfig.ConfigElement.SetAttributeNode(LibraryConfig.ConfigAttribute)
            ' New items always start with selected set to "0".
            LibraryConfig.ConfigAttribute = LibraryConfig.ConfigDocument.CreateAttribute("selected")
            LibraryConfig.ConfigAttribute.Value = "0"
            LibraryConfig.ConfigElement.SetAttributeNode(LibraryConfig.ConfigAttribute)
            LibraryConfig.ConfigNodes(0).AppendChild(LibraryConfig.ConfigElement)

            ' Selects the item just appended by its name so the four child elements can be added
            ' to it.
            LibraryConfig.ConfigNodes = LibraryConfig.ConfigNode.SelectNodes("/CodeLib/ConnectionProfileList/item[@name=" & LibraryConfig.XPathLiteral(sName) & "]")

            '*** Windows authentication

            LibraryConfig.ConfigElement = LibraryConfig.ConfigDocument.CreateElement("UseTrusted")                       'Create the Node
            LibraryConfig.ConfigElement.InnerText = CStr(rbWindows.Checked)
            LibraryConfig.ConfigNodes(0).AppendChild(LibraryConfig.ConfigElement)

            '*** UserName

            LibraryConfig.ConfigElement = LibraryConfig.ConfigDocument.CreateElement("UserName")                         'Create the Node
            LibraryConfig.ConfigElement.InnerText = txtLogin.Text
            LibraryConfig.ConfigNodes(0).AppendChild(LibraryConfig.ConfigElement)

            '*** Windows password
            LibraryConfig.ConfigElement = LibraryConfig.ConfigDocument.CreateElement("Password")                         'Create the Node
            LibraryConfig.ConfigElement.InnerText = LibraryConfig.EncryptString(txtPassword.Text, LibraryConfig.AppLabel)
            LibraryConfig.ConfigNodes(0).AppendChild(LibraryConfig.ConfigElement)

            '*** Server Name

            LibraryConfig.ConfigElement = LibraryConfig.ConfigDocument.CreateElement("ServerName")                       'Create the Node
            LibraryConfig.ConfigElement.InnerText = txtServer.Text
            LibraryConfig.ConfigNodes(0).AppendChild(LibraryConfig.ConfigElement)
        End If

        ' Every path that gets here writes the whole document to ConfigPath.
        LibraryConfig.ConfigDocument.Save(LibraryConfig.ConfigPath)

        '***

        ProfileName = txtProfile.Text.Trim

    End Sub

    ''' <summary>
    ''' Fills the server combo box and sets the initial state of OK.
    ''' </summary>
    Private Sub frmConn_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim Server As SQLDMO.Application = Nothing

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        'Create a new instance of the SQLDMO Server object
        Try
            Server = New SQLDMO.Application()
            ' Walks each server group and adds every registered server's name. Any SQLDMO failure
            ' is swallowed, so the form still opens with an empty list, and Finally quits the
            ' SQLDMO application.
            For Each rsServerGroups As SQLDMO.ServerGroup In Server.ServerGroups
                'Loop through each registered server
                For Each rsServer As SQLDMO.RegisteredServer In rsServerGroups.RegisteredServers
                    txtServer.Items.Add(rsServer.Name)
                Next
            Next
        Catch ex As Exception
        Finally
            If Not (Server Is Nothing) Then
                Server.Quit()
                Server = Nothing
            End If
        End Try

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        ' Runs the profile-name rule once at startup, because setting the server text in the
        ' constructor has already enabled OK through txtServer_TextChanged.
        Me.txtProfile_TextChanged(Me, Nothing)

    End Sub
End Class
