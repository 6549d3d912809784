' Declares a COM interface over the shell's shortcut object so managed code can read and write a
' shortcut's target, arguments, working directory, icon, hotkey and show command. It also declares
' a flags enum that controls how a link is resolved. Because the interface is IUnknown-based, the
' order of members must match the native method table exactly, and reordering or inserting members
' would call the wrong native slot. Text getters fill a StringBuilder supplied by the caller,
' whose capacity should be at least the count passed beside it.
Imports System
Imports System.Runtime.InteropServices
Imports System.Text

Namespace RenveRel.Samples.ShellLink.VB
    <ComImportAttribute()>
    <GuidAttribute("000214F9-0000-0000-C000-000000000046")>
    <InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IShortcutLink

        Sub GetPath(<Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pszFile As StringBuilder, ByVal cchMaxPath As Integer, _
          <Out()> ByRef pfd As Win32FindData, ByVal fFlags As GetPathFlags)

        ''' <summary>
        ''' The item-ID list comes back as a raw native pointer, not marshalled to any managed type.
        ''' </summary>
        Sub GetIDList(ByRef ppidl As IntPtr)

        Sub SetIDList(ByVal pidl As IntPtr)

        Sub GetDescription(<Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pszName As StringBuilder, _
          ByVal cchMaxName As Integer)

        Sub SetDescription(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszName As String)

        Sub GetWorkingDirectory(<Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pszDir As StringBuilder, _
          ByVal cchMaxPath As Integer)

        Sub SetWorkingDirectory(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszDir As String)

        Sub GetArguments(<Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pszArgs As StringBuilder, ByVal cchMaxPath As Integer)

        Sub SetArguments(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszArgs As String)

        Sub GetHotkey(ByRef pwHotkey As Short)

        Sub SetHotkey(ByVal wHotkey As Short)

        Sub GetShowCmd(ByRef piShowCmd As Integer)

        Sub SetShowCmd(ByVal iShowCmd As Integer)

        Sub GetIconLocation(<Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pszIconPath As StringBuilder, _
          ByVal cchIconPath As Integer, ByRef piIcon As Integer)

        Sub SetIconLocation(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszIconPath As String, _
           ByVal iIcon As Integer)

        Sub SetRelativePath(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszPathRel As String, _
          ByVal dwReserved As Integer)

        ''' <summary>
        ''' Flags combine with Or because each value is a distinct bit, so SLR_NO_UI Or SLR_UPDATE
        ''' gives 5.
        ''' </summary>
        Sub Resolve(ByVal hwnd As IntPtr, ByVal fFlags As ResolveFlags)

        Sub SetPath(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszFile As String)

    End Interface

    ' The attributes for IShellLink
    <FlagsAttribute()>
    Public Enum ResolveFlags As Integer
        SLR_NO_UI = 1
        SLR_ANY_MATCH = 2
        SLR_UPDATE = 4
        SLR_NOUPDATE = 8
        SLR_NOSEARCH = 16
        SLR_NOTRACK = 32
        SLR_NOLINKINFO = 64
        SLR_INVOKE_MSI = 128
    End Enum

End Namespace
