''' <summary>
''' Edits the syntax setting stored for the current database in the XML settings file. The caller
''' must set _tcbCodeType and _curTabPage before showing the form. The _tcbCodeType setter builds a
''' local combo box that holds the same items in the same order as the caller's combo. Because the
''' order matches, the closing handler can copy the selected index back to the caller's combo. On
''' close, the handler reloads the XML and writes the chosen text into the Syntax element of the DB
''' node whose name attribute equals AppState.strMDB. It also pushes that text to the tab page and
''' saves the file. If no DB node matches, nothing is written and nothing else is updated.
''' XPathLiteral quotes the name for the query: O'Brien becomes "O'Brien", and a'b"c becomes
''' concat('a',"'",'b"c').
''' </summary>
Public Class SyntaxSettingsForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Dim tcbCodeType As UtilityLibrary.WinControls.TextComboBox
    Dim curTabPage As CodeTabPage
    Public WriteOnly Property _curTabPage() As CodeTabPage
        Set(ByVal Value As CodeTabPage)
            curTabPage = Value
        End Set
    End Property
    Public WriteOnly Property _tcbCodeType() As UtilityLibrary.WinControls.TextComboBox
        Set(ByVal Value As UtilityLibrary.WinControls.TextComboBox)
            Me.TextComboBox1 = New UtilityLibrary.WinControls.TextComboBox
            Dim i As String = ""
            For Each i In Value.Items
                TextComboBox1.Items.Add(i.ToString)
            Next
            tcbCodeType = Value
            With TextComboBox1
                .TabIndex = 0
                .ToolBarUse = False
                Me.Controls.Add(Me.TextComboBox1)
                .Size = New System.Drawing.Size(244, 21)
                .Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                .Location = New System.Drawing.Point(1, 1)
                .Name = "TextComboBox1"
            End With
            TextComboBox1.Text = tcbCodeType.Text
        End Set
    End Property
    Private Sub frmSyntax_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        AppState.objDOC.Load(AppState.xmlPath)
        AppState.objNode = AppState.objDOC.DocumentElement
        AppState.objNodeList = AppState.objNode.SelectNodes("/CodeLib/DB[@name=" & XPathLiteral(AppState.strMDB) & "]")
        If AppState.objNodeList.Count > 0 Then
            AppState.objNodeList(0)("Syntax").InnerText = CType(TextComboBox1, System.Windows.Forms.ComboBox).Text
            CType(tcbCodeType, System.Windows.Forms.ComboBox).SelectedIndex = CType(TextComboBox1, System.Windows.Forms.ComboBox).SelectedIndex
            curTabPage.syntax = TextComboBox1.Text
            AppState.objDOC.Save(AppState.xmlPath)
        End If
    End Sub
    Private Shared Function XPathLiteral(ByVal s As String) As String
        If s.IndexOf("'"c) < 0 Then Return "'" & s & "'"
        If s.IndexOf(""""c) < 0 Then Return """" & s & """"
        Return "concat('" & s.Replace("'", "',""'"",'") & "')"
    End Function
End Class
