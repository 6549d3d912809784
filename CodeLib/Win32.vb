' Stands in for the Win32 API declarations the program calls (user32, gdi32, winmm, urlmon,
' uxtheme). There are no Windows DLLs here, so each member does its job through .NET; calls that
' only tune the look do nothing.
Namespace Win32

    ''' <summary>
    ''' The window calls see the program's own top-level forms (the active one first), the only
    ''' windows .NET can list. The device-context calls keep their handle model: DCs and bitmaps are
    ''' numbered objects in a table, BitBlt from the "DISPLAY" DC copies the screen, and a bitmap
    ''' that leaves a DC through SelectObject comes back as a GDI+ HBITMAP holding what was drawn,
    ''' so Bitmap.FromHbitmap reads it.
    ''' </summary>
    Public NotInheritable Class WindowsAPI

        Private Sub New()
        End Sub

#Region " Windows "

        Private Shared Function TopLevelForms() As ArrayList
            Dim forms As New ArrayList
            If Form.ActiveForm IsNot Nothing Then forms.Add(Form.ActiveForm)
            For i As Integer = Application.OpenForms.Count - 1 To 0 Step -1
                Dim f As Form = Application.OpenForms(i)
                If f.TopLevel AndAlso Not forms.Contains(f) Then forms.Add(f)
            Next
            Return forms
        End Function

        Public Shared Function GetForegroundWindow() As IntPtr
            Dim forms As ArrayList = TopLevelForms()
            If forms.Count = 0 Then Return IntPtr.Zero
            Return CType(forms(0), Form).Handle
        End Function

        ''' <summary>wCmd 2 (GW_HWNDNEXT) gives the window below hWnd, 3 the one above; Zero at the end.</summary>
        Public Shared Function GetNextWindow(ByVal hWnd As IntPtr, ByVal wCmd As Integer) As IntPtr
            Dim forms As ArrayList = TopLevelForms()
            Dim index As Integer = -1
            For i As Integer = 0 To forms.Count - 1
                If CType(forms(i), Form).Handle = hWnd Then
                    index = i
                    Exit For
                End If
            Next
            If index < 0 Then Return IntPtr.Zero
            If wCmd = 2 Then index += 1 Else index -= 1
            If index < 0 OrElse index >= forms.Count Then Return IntPtr.Zero
            Return CType(forms(index), Form).Handle
        End Function

        Public Shared Function GetWindowPlacement(ByVal hWnd As IntPtr, ByRef lpwndpl As WINDOWPLACEMENT) As Boolean
            Dim f As Form = TryCast(Control.FromHandle(hWnd), Form)
            If f Is Nothing Then Return False
            Dim bounds As Rectangle
            If f.WindowState = FormWindowState.Normal Then bounds = f.Bounds Else bounds = f.RestoreBounds
            ' SW_SHOWNORMAL 1, SW_SHOWMINIMIZED 2, SW_SHOWMAXIMIZED 3
            lpwndpl.showCmd = IIf(f.WindowState = FormWindowState.Maximized, 3, IIf(f.WindowState = FormWindowState.Minimized, 2, 1))
            lpwndpl.rcNormalPosition.left = bounds.Left
            lpwndpl.rcNormalPosition.top = bounds.Top
            lpwndpl.rcNormalPosition.right = bounds.Right
            lpwndpl.rcNormalPosition.bottom = bounds.Bottom
            Return True
        End Function

        Public Shared Function IsWindowVisible(ByVal hWnd As Integer) As Boolean
            Dim c As Control = Control.FromHandle(New IntPtr(hWnd))
            Return c IsNot Nothing AndAlso c.Visible
        End Function

        Public Shared Function GetWindowText(ByVal hWnd As IntPtr, ByRef lpString As STRINGBUFFER, ByVal nMaxCount As Integer) As Integer
            Dim c As Control = Control.FromHandle(hWnd)
            Dim text As String = ""
            If c IsNot Nothing Then text = c.Text
            If text.Length > nMaxCount - 1 Then text = text.Substring(0, Math.Max(nMaxCount - 1, 0))
            lpString.szText = text
            Return text.Length
        End Function

        ''' <summary>Only stops repainting flicker on Windows; nothing to do here.</summary>
        Public Shared Function LockWindowUpdate(ByVal hWndLock As IntPtr) As Boolean
            Return True
        End Function

        Public Shared Function GetDesktopWindow() As IntPtr
            Return IntPtr.Zero
        End Function

        ''' <summary>There are no native window styles here: reads 0, and setting one changes nothing.</summary>
        Public Shared Function GetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer
            Return 0
        End Function

        Public Shared Function SetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
            Return 0
        End Function

        ''' <summary>No visual-styles data here: Zero, so themed controls draw themselves.</summary>
        Public Shared Function OpenThemeData(ByVal hWnd As IntPtr, ByVal pszClassList As String) As IntPtr
            Return IntPtr.Zero
        End Function

        Public Shared Function CloseThemeData(ByVal hTheme As IntPtr) As Integer
            Return 0
        End Function

#End Region

#Region " Device contexts and bitmaps "

        Private NotInheritable Class DeviceContext
            Public IsScreen As Boolean
            Public Stock As New Bitmap(1, 1)
            Public Selected As Bitmap
        End Class

        ' The table's own handles are negative, so they never meet a real HBITMAP (positive).
        Private Shared ReadOnly _objects As New Hashtable
        Private Shared _nextHandle As Long = -&H1000

        Private Shared Function AddObject(ByVal value As Object) As IntPtr
            SyncLock _objects
                _nextHandle -= 1
                _objects(_nextHandle) = value
                Return New IntPtr(_nextHandle)
            End SyncLock
        End Function

        Private Shared Function FindObject(ByVal handle As IntPtr) As Object
            SyncLock _objects
                Return _objects(handle.ToInt64())
            End SyncLock
        End Function

        ''' <summary>Drops every handle of value from the table.</summary>
        Private Shared Sub RemoveObject(ByVal value As Object)
            SyncLock _objects
                Dim keys As New ArrayList
                For Each pair As DictionaryEntry In _objects
                    If pair.Value Is value Then keys.Add(pair.Key)
                Next
                For Each key As Long In keys
                    _objects.Remove(key)
                Next
            End SyncLock
        End Sub

        Public Shared Function CreateDC(ByVal lpszDriver As String, ByVal lpszDevice As String, ByVal lpszOutput As String, ByVal lpInitData As IntPtr) As IntPtr
            Dim dc As New DeviceContext()
            dc.IsScreen = String.Equals(lpszDriver, "DISPLAY", StringComparison.OrdinalIgnoreCase)
            Return AddObject(dc)
        End Function

        Public Shared Function CreateCompatibleDC(ByVal hdc As IntPtr) As IntPtr
            Dim dc As New DeviceContext()
            dc.Selected = dc.Stock
            Return AddObject(dc)
        End Function

        ''' <summary>8 (HORZRES) and 10 (VERTRES): the primary screen's size in pixels.</summary>
        Public Shared Function GetDeviceCaps(ByVal hdc As Integer, ByVal nIndex As Integer) As Integer
            Select Case nIndex
                Case 8 : Return Screen.PrimaryScreen.Bounds.Width
                Case 10 : Return Screen.PrimaryScreen.Bounds.Height
            End Select
            Return 0
        End Function

        Public Shared Function CreateCompatibleBitmap(ByVal hdc As IntPtr, ByVal nWidth As Integer, ByVal nHeight As Integer) As IntPtr
            Return AddObject(New Bitmap(nWidth, nHeight))
        End Function

        ''' <summary>Selects a bitmap into a memory DC and returns the handle of the one it replaces.</summary>
        Public Shared Function SelectObject(ByVal hdc As IntPtr, ByVal hObject As IntPtr) As IntPtr
            Dim dc As DeviceContext = TryCast(FindObject(hdc), DeviceContext)
            Dim bmp As Bitmap = TryCast(FindObject(hObject), Bitmap)
            If dc Is Nothing OrElse bmp Is Nothing Then Return IntPtr.Zero
            Dim previous As Bitmap = dc.Selected
            dc.Selected = bmp
            If previous Is Nothing Then Return IntPtr.Zero
            ' A fresh HBITMAP of the pixels as they are now, registered as another handle of the bitmap.
            Dim handle As IntPtr = previous.GetHbitmap()
            SyncLock _objects
                _objects(handle.ToInt64()) = previous
            End SyncLock
            Return handle
        End Function

        ''' <summary>Copies a block from the screen (or from another memory DC) into the destination DC's bitmap.</summary>
        Public Shared Function BitBlt(ByVal hdcDest As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSrc As IntPtr, ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As Integer) As Boolean
            Dim dest As DeviceContext = TryCast(FindObject(hdcDest), DeviceContext)
            Dim src As DeviceContext = TryCast(FindObject(hdcSrc), DeviceContext)
            If dest Is Nothing OrElse src Is Nothing OrElse dest.Selected Is Nothing Then Return False
            Dim g As Graphics = Graphics.FromImage(dest.Selected)
            Try
                If src.IsScreen Then
                    g.CopyFromScreen(nXSrc, nYSrc, nXDest, nYDest, New Size(nWidth, nHeight), CType(dwRop, CopyPixelOperation))
                Else
                    g.DrawImage(src.Selected, New Rectangle(nXDest, nYDest, nWidth, nHeight), nXSrc, nYSrc, nWidth, nHeight, GraphicsUnit.Pixel)
                End If
            Finally
                g.Dispose()
            End Try
            Return True
        End Function

        Public Shared Function DeleteDC(ByVal hdc As IntPtr) As IntPtr
            Dim dc As DeviceContext = TryCast(FindObject(hdc), DeviceContext)
            If dc Is Nothing Then Return IntPtr.Zero
            RemoveObject(dc)
            RemoveObject(dc.Stock)
            dc.Stock.Dispose()
            Return New IntPtr(1)
        End Function

        ''' <summary>Frees a bitmap with all its handles; an HBITMAP made by SelectObject is freed natively too.</summary>
        Public Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
            Dim bmp As Bitmap = TryCast(FindObject(hObject), Bitmap)
            If bmp Is Nothing Then Return False
            SyncLock _objects
                For Each pair As DictionaryEntry In _objects
                    If pair.Value Is bmp AndAlso CLng(pair.Key) > 0 Then FreeHbitmap(New IntPtr(CLng(pair.Key)))
                Next
            End SyncLock
            RemoveObject(bmp)
            bmp.Dispose()
            Return True
        End Function

        <System.Runtime.InteropServices.DllImport("gdi32", EntryPoint:="DeleteObject")>
        Private Shared Function NativeDeleteObject(ByVal hObject As IntPtr) As Boolean
        End Function

        <System.Runtime.InteropServices.DllImport("gdiplus", EntryPoint:="GdipDisposeImage")>
        Private Shared Function GdipDisposeImage(ByVal image As IntPtr) As Integer
        End Function

        ''' <summary>GetHbitmap gives a GDI handle on Windows and a GDI+ image under Mono.</summary>
        Private Shared Sub FreeHbitmap(ByVal handle As IntPtr)
            Try
                NativeDeleteObject(handle)
            Catch ex As TypeLoadException
                GdipDisposeImage(handle)
            End Try
        End Sub

#End Region

#Region " Sound and download "

        ''' <summary>Plays a wave file (SND_FILENAME) to the end; False when it can't be played.</summary>
        Public Shared Function PlaySound(ByVal pszSound As String, ByVal hmod As UInteger, ByVal fdwSound As PlaySoundFlags) As Boolean
            Try
                Dim player As New System.Media.SoundPlayer(pszSound)
                Try
                    player.PlaySync()
                Finally
                    player.Dispose()
                End Try
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Saves szURL to szFileName: "mhtml:file://archive!location" takes the part with that
        ''' Content-Location out of a saved .mht page, anything else goes through WebClient. Returns
        ''' 0 (S_OK) or an error HRESULT, as the API does; it never throws.
        ''' </summary>
        Public Shared Function URLDownloadToFile(ByVal pCaller As Integer, ByVal szURL As String, ByVal szFileName As String, ByVal dwReserved As Integer, ByVal lpfnCB As Integer) As Integer
            Const INET_E_DOWNLOAD_FAILURE As Integer = &H800C0008
            Try
                If szURL.StartsWith("mhtml:file://", StringComparison.OrdinalIgnoreCase) Then
                    Dim bang As Integer = szURL.IndexOf("!"c)
                    If bang < 0 Then Return INET_E_DOWNLOAD_FAILURE
                    Dim part As Byte() = ReadMhtPart(szURL.Substring(13, bang - 13), szURL.Substring(bang + 1))
                    If part Is Nothing Then Return INET_E_DOWNLOAD_FAILURE
                    System.IO.File.WriteAllBytes(szFileName, part)
                Else
                    Dim client As New System.Net.WebClient()
                    Try
                        client.DownloadFile(szURL, szFileName)
                    Finally
                        client.Dispose()
                    End Try
                End If
                Return 0
            Catch ex As Exception
                Return INET_E_DOWNLOAD_FAILURE
            End Try
        End Function

        ''' <summary>The decoded body of the MIME part whose Content-Location is location, or Nothing.</summary>
        Private Shared Function ReadMhtPart(ByVal archive As String, ByVal location As String) As Byte()
            Dim latin1 As System.Text.Encoding = System.Text.Encoding.GetEncoding(28591)
            Dim text As String = System.IO.File.ReadAllText(archive, latin1)
            Dim boundary As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(text, "boundary=""?([^"";\r\n]+)""?", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If Not boundary.Success Then Return Nothing
            Dim parts As String() = text.Split(New String() {"--" & boundary.Groups(1).Value}, StringSplitOptions.None)
            For i As Integer = 1 To parts.Length - 1
                Dim split As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(parts(i), "^(.*?)\r?\n\r?\n(.*)$", System.Text.RegularExpressions.RegexOptions.Singleline)
                If Not split.Success Then Continue For
                Dim headers As String = split.Groups(1).Value
                Dim where As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(headers, "^Content-Location:\s*(.+?)\s*$", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline)
                If Not where.Success OrElse Not String.Equals(where.Groups(1).Value, location, StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim body As String = split.Groups(2).Value
                Dim encoding As String = System.Text.RegularExpressions.Regex.Match(headers, "^Content-Transfer-Encoding:\s*(\S+)", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline).Groups(1).Value.ToLowerInvariant()
                Select Case encoding
                    Case "base64"
                        Return Convert.FromBase64String(System.Text.RegularExpressions.Regex.Replace(body, "\s", ""))
                    Case "quoted-printable"
                        body = System.Text.RegularExpressions.Regex.Replace(body, "=\r?\n", "")
                        body = System.Text.RegularExpressions.Regex.Replace(body, "=([0-9A-Fa-f]{2})", AddressOf DecodeHexByte)
                        Return latin1.GetBytes(body.TrimEnd(ControlChars.Cr, ControlChars.Lf))
                    Case Else
                        Return latin1.GetBytes(body.TrimEnd(ControlChars.Cr, ControlChars.Lf))
                End Select
            Next
            Return Nothing
        End Function

        ''' <summary>The character of a quoted-printable "=XX" match.</summary>
        Private Shared Function DecodeHexByte(ByVal m As System.Text.RegularExpressions.Match) As String
            Return CStr(ChrW(Convert.ToInt32(m.Groups(1).Value, 16)))
        End Function

#End Region

    End Class

    Public Structure RECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure

    Public Structure WINDOWPLACEMENT
        Public showCmd As Integer
        Public rcNormalPosition As RECT
    End Structure

    Public Structure STRINGBUFFER
        Public szText As String
    End Structure

    <Flags()>
    Public Enum PlaySoundFlags As Integer
        SND_FILENAME = &H20000
    End Enum

    ''' <summary>WIN32_FIND_DATAW, filled by IShellLinkW.GetPath.</summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, CharSet:=System.Runtime.InteropServices.CharSet.Unicode)>
    Public Structure Win32FindData
        Public dwFileAttributes As Integer
        Public ftCreationTime As System.Runtime.InteropServices.ComTypes.FILETIME
        Public ftLastAccessTime As System.Runtime.InteropServices.ComTypes.FILETIME
        Public ftLastWriteTime As System.Runtime.InteropServices.ComTypes.FILETIME
        Public nFileSizeHigh As Integer
        Public nFileSizeLow As Integer
        Public dwReserved0 As Integer
        Public dwReserved1 As Integer
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=260)>
        Public cFileName As String
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=14)>
        Public cAlternateFileName As String
    End Structure

    ''' <summary>The SLGP_* flags of IShellLinkW.GetPath.</summary>
    <Flags()>
    Public Enum GetPathFlags As Integer
        SLGP_SHORTPATH = &H1
        SLGP_UNCPRIORITY = &H2
        SLGP_RAWPATH = &H4
    End Enum

End Namespace
