Imports System.ComponentModel
Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' In the root namespace this name is the program's own, not System.Drawing's FontConverter. Two
''' roles: the editor options dialog of MainForm's EditorSettingsClick, a PropertyGrid over
''' EditorOptions (modSettings.vb) read from and saved to the registry keys that
''' MainForm.ApplyEditorSettings reads; and StringToFont/ConvertFont, which turn the
''' Font.ToString() text kept in the registry back into a Font.
''' </summary>
Public Class FontConverter
    Inherits System.Windows.Forms.Form

    Public Enum IconPickerMode
        Alphabetical
        Categorized
    End Enum

    Private Const DefaultTextFont As String = "[Font: Name=Courier New, Size=10, Units=3, GdiCharSet=1, GdiVerticalFont=False]"

    Private grid As New PropertyGrid
    Private options As New EditorOptions
    Private WithEvents btnOK As New Button
    Private btnCancel As New Button

    Public Sub New()
        Text = "Editor Options"
        StartPosition = FormStartPosition.CenterParent
        ShowInTaskbar = False
        MinimizeBox = False
        MaximizeBox = False
        ClientSize = New Size(380, 440)

        Dim buttons As New Panel
        buttons.Dock = DockStyle.Bottom
        buttons.Height = 36
        btnOK.Text = "OK"
        btnOK.SetBounds(212, 6, 75, 24)
        btnCancel.Text = "Cancel"
        btnCancel.DialogResult = Windows.Forms.DialogResult.Cancel
        btnCancel.SetBounds(296, 6, 75, 24)
        buttons.Controls.Add(btnOK)
        buttons.Controls.Add(btnCancel)
        grid.Dock = DockStyle.Fill
        Controls.Add(grid)
        Controls.Add(buttons)
        AcceptButton = btnOK
        CancelButton = btnCancel

        ' Each option is the registry key of its name; a missing key takes the option's default.
        For Each p As PropertyDescriptor In TypeDescriptor.GetProperties(options)
            If p.PropertyType Is GetType(Font) Then
                p.SetValue(options, StringToFont(GetSetting(LibraryConfig.Passphrase, "Settings", p.Name, DefaultTextFont)))
            Else
                Dim fallback As DefaultValueAttribute = CType(p.Attributes(GetType(DefaultValueAttribute)), DefaultValueAttribute)
                p.SetValue(options, Convert.ChangeType(GetSetting(LibraryConfig.Passphrase, "Settings", p.Name, CStr(fallback.Value)), p.PropertyType, CultureInfo.InvariantCulture))
            End If
        Next
        grid.SelectedObject = options
    End Sub

    Public Property Mode() As IconPickerMode
        Get
            Return IIf(grid.PropertySort = PropertySort.Alphabetical, IconPickerMode.Alphabetical, IconPickerMode.Categorized)
        End Get
        Set(ByVal Value As IconPickerMode)
            grid.PropertySort = IIf(Value = IconPickerMode.Alphabetical, PropertySort.Alphabetical, PropertySort.CategorizedAlphabetical)
        End Set
    End Property

    ''' <summary>
    ''' The form that opens the dialog; it owns it and the dialog is centred on it.
    ''' </summary>
    Public Property Sender() As Form
        Get
            Return Owner
        End Get
        Set(ByVal Value As Form)
            Owner = Value
        End Set
    End Property

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        For Each p As PropertyDescriptor In TypeDescriptor.GetProperties(options)
            SaveSetting(LibraryConfig.Passphrase, "Settings", p.Name, Convert.ToString(p.GetValue(options), CultureInfo.InvariantCulture))
        Next
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' A Font from Font.ToString() text such as
    ''' "[Font: Name=Courier New, Size=10, Units=3, GdiCharSet=1, GdiVerticalFont=False]".
    ''' </summary>
    Public Shared Function StringToFont(ByVal text As String) As Font
        Dim m As Match = Regex.Match(text, "Name=(?<name>[^,\]]+), Size=(?<size>.+?), Units=(?<units>\d+), GdiCharSet=(?<charset>\d+), GdiVerticalFont=(?<vertical>\w+)")
        Dim size As Single
        ' The size was written in the culture of the day: "8.25" or "8,25".
        If Not Single.TryParse(m.Groups("size").Value, NumberStyles.Float, CultureInfo.CurrentCulture, size) Then
            size = Single.Parse(m.Groups("size").Value.Replace(","c, "."c), CultureInfo.InvariantCulture)
        End If
        Return New Font(m.Groups("name").Value, size, FontStyle.Regular, CType(CInt(m.Groups("units").Value), GraphicsUnit), CByte(m.Groups("charset").Value), CBool(m.Groups("vertical").Value))
    End Function

    Public Shared Function ConvertFont(ByVal text As String) As Font
        Return StringToFont(text)
    End Function
End Class
