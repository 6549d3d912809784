''' <summary>
''' The program's global state: the shared SQL objects, the configuration XML and the values the
''' login and the start-up read and write. Every member is Shared; AppSettings and AppState were
''' older names for parts of it.
''' </summary>
Public NotInheritable Class LibraryConfig

    Private Sub New()
    End Sub

#Region " SQL "
    ''' <summary>The open connection to the CodeLib catalog, opened by MainForm.LoadCodeTables.</summary>
    Public Shared Connection As System.Data.SqlClient.SqlConnection
    Public Shared Command As System.Data.SqlClient.SqlCommand
    Public Shared Reader As System.Data.SqlClient.SqlDataReader
    ''' <summary>The full connection string built from the chosen profile (not just the host).</summary>
    Public Shared ServerName As String = ""
    ''' <summary>Name of the current library: its tables are Items&lt;prefix&gt;, Files&lt;prefix&gt; ...</summary>
    Public Shared ConnectionPrefix As String = ""
#End Region

#Region " Configuration XML "
    ''' <summary>The settings file beside the program: &lt;CodeLib&gt;&lt;ConnectionProfileList/&gt;&lt;/CodeLib&gt; at least.</summary>
    Public Shared ConfigPath As String = System.IO.Path.Combine(Application.StartupPath, "CodeLib.xml")
    Public Shared ConfigDocument As New System.Xml.XmlDocument()
    Public Shared ConfigNode As System.Xml.XmlNode
    Public Shared ConfigNodes As System.Xml.XmlNodeList
    Public Shared ConfigElement As System.Xml.XmlElement
    Public Shared ConfigAttribute As System.Xml.XmlAttribute
    ''' <summary>Name of the chosen connection profile (item/@name).</summary>
    Public Shared DefaultSetting As String = ""
    ''' <summary>The blog entries file that BlogStore reads and writes (same &lt;CodeLib&gt; root).</summary>
    Public Shared BlogPath As String = System.IO.Path.Combine(Application.StartupPath, "CodeLibBlog.xml")
    ''' <summary>
    ''' The database file DatabaseInfoForm describes when a library lives in a file. Libraries on
    ''' SQL Server have none, so it stays empty and the form lists no file details.
    ''' </summary>
    Public Shared DatabaseFile As String = ""
#End Region

#Region " Session "
    ''' <summary>The logged-in user name (set by LoginForm).</summary>
    Public Shared LastError As String = ""
    ''' <summary>The user's rights bits from CodeUsers.Rights: 1 edit, 4 and 8 one Tools command each; LoginForm reads bit 2.</summary>
    Public Shared Counter As Integer
    ''' <summary>True when the user may edit (rights bit 1).</summary>
    Public Shared IsEnabled As Boolean
    ''' <summary>True while a search runs; further Enter presses are swallowed.</summary>
    Public Shared IsLoaded As Boolean
#End Region

#Region " Program "
    ''' <summary>The application name under which GetSetting/SaveSetting keep the settings.</summary>
    Public Shared Passphrase As String = "CodeLib"
    ''' <summary>The key EncryptString/DecryptString use for stored passwords.</summary>
    Public Shared AppLabel As String = "CodeLib"
    Public Shared Title As String = "CodeLib"
    ''' <summary>The interface texts of the chosen language file.</summary>
    Public Shared Store As New LanguageFile()
    ''' <summary>
    ''' The highlighting names the code editor offers, in the order of the syntax combo; an item's
    ''' Syntax column stores the index into this list.
    ''' </summary>
    Public Shared Names As String() = New String() {"C#", "VBNET", "C++.NET", "Java", "JavaScript", "HTML", "XML", "ASP/XHTML", "PHP", "BAT", "TeX", "Boo", "Coco", "Patch"}
#End Region

#Region " Helpers "

    ''' <summary>
    ''' Quotes a value as an XPath string literal, using concat() when it holds both quote kinds.
    ''' </summary>
    Public Shared Function XPathLiteral(ByVal value As String) As String
        If Not value.Contains("'") Then Return "'" & value & "'"
        If Not value.Contains("""") Then Return """" & value & """"
        Return "concat('" & value.Replace("'", "',""'"",'") & "')"
    End Function

    ''' <summary>
    ''' TripleDES over the UTF-8 text with the MD5 hash of key as the cipher key, as base64. A
    ''' password of up to 15 bytes gives 24 characters, so it fits the 30-character Password column.
    ''' </summary>
    Public Shared Function EncryptString(ByVal text As String, ByVal key As String) As String
        Dim cipher As System.Security.Cryptography.ICryptoTransform = CreateCipher(key).CreateEncryptor()
        Try
            Dim plain As Byte() = System.Text.Encoding.UTF8.GetBytes(text)
            Return Convert.ToBase64String(cipher.TransformFinalBlock(plain, 0, plain.Length))
        Finally
            cipher.Dispose()
        End Try
    End Function

    Public Shared Function DecryptString(ByVal text As String, ByVal key As String) As String
        Dim cipher As System.Security.Cryptography.ICryptoTransform = CreateCipher(key).CreateDecryptor()
        Try
            Dim data As Byte() = Convert.FromBase64String(text)
            Return System.Text.Encoding.UTF8.GetString(cipher.TransformFinalBlock(data, 0, data.Length))
        Finally
            cipher.Dispose()
        End Try
    End Function

    Private Shared Function CreateCipher(ByVal key As String) As System.Security.Cryptography.TripleDES
        Dim des As System.Security.Cryptography.TripleDES = System.Security.Cryptography.TripleDES.Create()
        Dim md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
        Try
            des.Key = md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(key))
        Finally
            md5.Dispose()
        End Try
        des.Mode = System.Security.Cryptography.CipherMode.ECB
        des.Padding = System.Security.Cryptography.PaddingMode.PKCS7
        Return des
    End Function

    Private Shared _lastTyped As String = ""
    Private Shared _completing As Boolean

    ''' <summary>
    ''' Called from TextChanged: completes the typed text with the first item that starts with it
    ''' and selects the added part, so typing on replaces it. Deleting (the typed text got no longer)
    ''' does not complete again, so Backspace can remove the proposal.
    ''' </summary>
    Public Shared Sub AutoCompleteText(ByVal combo As ComboBox)
        If _completing Then Return
        Dim typed As String = combo.Text
        Dim deleting As Boolean = typed.Length <= _lastTyped.Length AndAlso _lastTyped.StartsWith(typed, StringComparison.CurrentCultureIgnoreCase)
        _lastTyped = typed
        If deleting OrElse typed.Length = 0 Then Return

        Dim index As Integer = combo.FindString(typed)
        If index < 0 Then Return
        Dim item As String = combo.GetItemText(combo.Items(index))
        If item.Length <= typed.Length Then Return

        _completing = True
        Try
            combo.Text = typed & item.Substring(typed.Length)
            combo.SelectionStart = typed.Length
            combo.SelectionLength = item.Length - typed.Length
        Finally
            _completing = False
        End Try
    End Sub

    ''' <summary>Writes image as a JPEG file with the given quality (0-100).</summary>
    Public Shared Sub SaveJpeg(ByVal image As Image, ByVal fileName As String, ByVal quality As Integer)
        Dim jpegCodec As System.Drawing.Imaging.ImageCodecInfo = Nothing
        For Each codec As System.Drawing.Imaging.ImageCodecInfo In System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
            If codec.FormatID = System.Drawing.Imaging.ImageFormat.Jpeg.Guid Then jpegCodec = codec
        Next
        Dim parameters As New System.Drawing.Imaging.EncoderParameters(1)
        Try
            parameters.Param(0) = New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.Quality, CLng(quality))
            image.Save(fileName, jpegCodec, parameters)
        Finally
            parameters.Dispose()
        End Try
    End Sub

#End Region

End Class
