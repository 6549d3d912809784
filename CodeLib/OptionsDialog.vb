''' <summary>
''' Application options: the AppSettings class in a property grid. Each property is read from and
''' written to the registry value of the same name (application LibraryConfig.Passphrase,
''' section "Settings"), where the program reads it back; the defaults are the readers' defaults.
''' </summary>
Partial Public Class OptionsDialog

    Private _settings As New AppSettings

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub OptionsDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim app As String = LibraryConfig.Passphrase
        With _settings
            .Language = GetSetting(app, "Settings", "Language", "english.xml")
            .SaveLayout = CBool(GetSetting(app, "Settings", "SaveLayout", "False"))
            .SaveState = CBool(GetSetting(app, "Settings", "SaveState", "False"))
            .QuickLaunch = CBool(GetSetting(app, "Settings", "QuickLaunch", "False"))
            .Desktop = CBool(GetSetting(app, "Settings", "Desktop", "False"))
            .Quality = GetSetting(app, "Settings", "Quality", "75")
            .BackupDB = CBool(GetSetting(app, "Settings", "BackupDB", "False"))
            .BackupPath = GetSetting(app, "Settings", "BackupPath", "")
        End With
        PropertyGrid1.SelectedObject = _settings
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim app As String = LibraryConfig.Passphrase
        ' The capture reads Quality with CInt, so only the number is stored ("75%" becomes "75").
        Dim quality As String = CStr(_settings.Quality).Replace("%", "").Trim()
        With _settings
            SaveSetting(app, "Settings", "Language", CStr(.Language))
            SaveSetting(app, "Settings", "SaveLayout", .SaveLayout.ToString())
            SaveSetting(app, "Settings", "SaveState", .SaveState.ToString())
            SaveSetting(app, "Settings", "QuickLaunch", .QuickLaunch.ToString())
            SaveSetting(app, "Settings", "Desktop", .Desktop.ToString())
            SaveSetting(app, "Settings", "Quality", quality)
            SaveSetting(app, "Settings", "BackupDB", .BackupDB.ToString())
            SaveSetting(app, "Settings", "BackupPath", CStr(.BackupPath))
        End With
    End Sub

End Class
