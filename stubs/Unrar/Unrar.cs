// Stand-in for RARLab's native unrar.dll and its thin .NET wrapper class "Unrar", which cannot be
// had on this machine. The same calls, structures and return codes, done in managed code with the
// SharpCompress package (reads RAR 1.5-5.x). Only what CodeLib calls is here.
using System;
using System.IO;
using System.Runtime.InteropServices;
using SharpCompress.Archives.Rar;
using SharpCompress.Readers;
using SharpCompress.Readers.Rar;

/// <summary>
/// Maps the unrar.dll calls onto SharpCompress: the handle is a GCHandle to an Archive holding the
/// stream, mode and password; the first RARReadHeader opens a RarReader with the password set by
/// then, each call moves one entry on, and RARProcessFile skips, tests or writes that entry.
/// </summary>
public static class Unrar
{
    // unrar.dll return codes
    const int ERAR_END_ARCHIVE = 10, ERAR_BAD_DATA = 12, ERAR_BAD_ARCHIVE = 13,
              ERAR_EOPEN = 15, ERAR_ECREATE = 16, ERAR_ECLOSE = 17;
    // RARProcessFile operations and RAROpenArchive modes
    const int RAR_SKIP = 0, RAR_TEST = 1, RAR_OM_LIST = 0;

    public enum RarOperations
    {
        OP_EXTRACT = 0, OP_TEST = 1, OP_LIST = 2,
        Extract = 0, Test = 1, OpenList = 2
    }

    public struct RAROpenArchiveData
    {
        public string ArcName;
        public uint OpenMode;
        public uint OpenResult;
        public string CmtBuf;
        public uint CmtBufSize;
    }

    public struct RARHeaderData
    {
        public string FileName;
        public uint PackSize;
        public uint UnpSize;
        public uint FileTime;
    }

    class Archive
    {
        public Stream Stream;
        public uint Mode;
        public string Password;
        public IReader Reader;
    }

    static Archive Get(IntPtr handle) =>
        handle == IntPtr.Zero ? null : (Archive)GCHandle.FromIntPtr(handle).Target;

    public static IntPtr RAROpenArchive(ref RAROpenArchiveData data)
    {
        Stream stream;
        try { stream = File.OpenRead(data.ArcName); }
        catch (Exception) { data.OpenResult = ERAR_EOPEN; return IntPtr.Zero; }
        bool isRar;
        try { isRar = RarArchive.IsRarFile(stream, new ReaderOptions { LeaveStreamOpen = true }); }
        catch (Exception) { isRar = false; }
        if (!isRar) { stream.Dispose(); data.OpenResult = ERAR_BAD_ARCHIVE; return IntPtr.Zero; }
        stream.Position = 0;
        // CmtBuf is left untouched, unlike unrar.dll, which reads the archive comment into it when
        // it is given.
        data.OpenResult = 0;
        return GCHandle.ToIntPtr(GCHandle.Alloc(new Archive { Stream = stream, Mode = data.OpenMode }));
    }

    public static void RARSetPassword(IntPtr handle, string password)
    {
        var a = Get(handle);
        if (a != null) a.Password = password;
    }

    public static int RARReadHeader(IntPtr handle, ref RARHeaderData header)
    {
        var a = Get(handle);
        if (a == null) return ERAR_EOPEN;
        try
        {
            if (a.Reader == null)
                a.Reader = RarReader.Open(a.Stream, new ReaderOptions { Password = a.Password, LeaveStreamOpen = true });
            if (!a.Reader.MoveToNextEntry()) return ERAR_END_ARCHIVE;
        }
        catch (Exception) { return ERAR_BAD_DATA; }
        var e = a.Reader.Entry;
        header.FileName = e.Key.Replace('\\', Path.DirectorySeparatorChar).Replace('/', Path.DirectorySeparatorChar);
        header.PackSize = (uint)e.CompressedSize;
        header.UnpSize = (uint)e.Size;
        var t = e.LastModifiedTime ?? new DateTime(1980, 1, 1);
        header.FileTime = (uint)((t.Year - 1980) << 25 | t.Month << 21 | t.Day << 16 | t.Hour << 11 | t.Minute << 5 | t.Second / 2);
        return 0;
    }

    // A relative destination (DestName, else DestPath + the stored name) is taken from the
    // current directory; an empty DestPath means the current directory.
    public static int RARProcessFile(IntPtr handle, int operation, string destPath, string destName)
    {
        var a = Get(handle);
        if (a == null || a.Reader == null) return ERAR_BAD_ARCHIVE;
        if (operation == RAR_SKIP || a.Mode == RAR_OM_LIST) return 0;
        var e = a.Reader.Entry;
        if (operation == RAR_TEST)
        {
            try { using (var s = a.Reader.OpenEntryStream()) s.CopyTo(Stream.Null); return 0; }
            catch (Exception) { return ERAR_BAD_DATA; }
        }
        string name = e.Key.Replace('\\', Path.DirectorySeparatorChar).Replace('/', Path.DirectorySeparatorChar);
        string target = Path.GetFullPath(!string.IsNullOrEmpty(destName) ? destName
            : Path.Combine(string.IsNullOrEmpty(destPath) ? "." : destPath, name));
        if (e.IsDirectory)
        {
            try { Directory.CreateDirectory(target); return 0; }
            catch (Exception) { return ERAR_ECREATE; }
        }
        FileStream output;
        try
        {
            Directory.CreateDirectory(Path.GetDirectoryName(target));
            output = File.Create(target);
        }
        catch (Exception) { return ERAR_ECREATE; }
        try { using (output) a.Reader.WriteEntryTo(output); }
        catch (Exception) { return ERAR_BAD_DATA; }
        // Only the write time is restored; unrar.dll also restores file attributes.
        if (e.LastModifiedTime.HasValue) File.SetLastWriteTime(target, e.LastModifiedTime.Value);
        return 0;
    }

    public static int RARCloseArchive(IntPtr handle)
    {
        var a = Get(handle);
        if (a == null) return ERAR_ECLOSE;
        a.Reader?.Dispose();
        a.Stream.Dispose();
        GCHandle.FromIntPtr(handle).Free();
        return 0;
    }
}
