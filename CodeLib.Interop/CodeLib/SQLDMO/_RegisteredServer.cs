/*
 * Describes one registered-server entry. Name, Login, Password, UseTrustedConnection and
 * PersistFlags are read-write, while SaLogin and the version numbers are read-only. Its Remove
 * takes no argument, unlike the Remove(index) of RegisteredServers.
 */
namespace CodeLib.SQLDMO
{
    using System;
    using System.Drawing.Design;
    using System.Runtime.InteropServices;

    [ComImport, TypeLibType(0x10c0), InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("10021906-E260-11CF-AE68-00AA004A34D5")]
    public interface _RegisteredServer
    {
        [DispId(100)]
        void Remove();

        [DispId(1)]
        _Application Application { get; }
        [DispId(10)]
        string Login { [return: MarshalAs(UnmanagedType.BStr)] get; set; }
        [DispId(9)]
        string Name { [return: MarshalAs(UnmanagedType.BStr)] get; set; }
        [DispId(2)]
        _IVSQLDMOStdObject Parent { get; }
        [DispId(11)]
        string Password { [return: MarshalAs(UnmanagedType.BStr)] get; set; }
        [DispId(0x10)]
        int PersistFlags { get; set; }
        [DispId(7)]
        Properties Properties { get; }
        /// <summary>
        /// SaLogin is read-only, so it cannot be set through this interface.
        /// </summary>
        [DispId(15)]
        bool SaLogin { [return: MarshalAs(UnmanagedType.VariantBool)] get; }
        [DispId(4)]
        SQLDMO_OBJECT_TYPE TypeOf { get; }
        [DispId(3)]
        int UserData { get; set; }
        /// <summary>
        /// UseTrustedConnection is an int rather than a bool. It is therefore not marshalled as a
        /// VARIANT_BOOL the way SaLogin is.
        /// </summary>
        [DispId(12)]
        int UseTrustedConnection { get; set; }
        [DispId(13)]
        int VersionMajor { get; }
        [DispId(14)]
        int VersionMinor { get; }
    }
}
