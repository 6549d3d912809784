/*
 * Describes the object that every SQLDMO interface here points back to through its Application
 * member. From it a caller reaches the ServerGroups and SQLServers collections, lists server names
 * and reads version numbers and settings.
 */
namespace CodeLib.SQLDMO
{
    using System;
    using System.Drawing.Design;
    using System.Reflection;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Name sits at DispId 0, which agrees with DefaultMember("Name").
    /// </summary>
    [ComImport, DefaultMember("Name"), TypeLibType(0x10c0), Guid("10020106-E260-11CF-AE68-00AA004A34D5"), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface _Application
    {
        [DispId(100)]
        void Quit();
        /// <summary>
        /// The result is a NameList, so it is read through its Item, Count or foreach rather than
        /// as a .NET array.
        /// </summary>
        [DispId(0x66)]
        NameList ListAvailableSQLServers();

        [DispId(1)]
        _Application Application { get; }
        [DispId(20)]
        int BlockingTimeout { get; set; }
        [DispId(10)]
        string FullName { [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(15)]
        string GroupRegistrationServer { [return: MarshalAs(UnmanagedType.BStr)] get; set; }
        [DispId(0x11)]
        int GroupRegistrationVersion { get; }
        [DispId(0)]
        string Name { [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(12)]
        string ODBCVersionString { [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(2)]
        _IVSQLDMOStdObject Parent { get; }
        [DispId(7)]
        Properties Properties { get; }
        [DispId(0x10)]
        ServerGroups ServerGroups { get; }
        [DispId(11)]
        SQLServers SQLServers { get; }
        [DispId(4)]
        SQLDMO_OBJECT_TYPE TypeOf { get; }
        /// <summary>
        /// The value is marshalled as a VARIANT_BOOL, so COM -1 maps to true.
        /// </summary>
        [DispId(0x13)]
        bool UseCurrentUserServerGroups { [return: MarshalAs(UnmanagedType.VariantBool)] get; set; }
        [DispId(3)]
        int UserData { get; set; }
        /// <summary>
        /// VersionBuild, VersionMajor and VersionMinor are separate integers that callers must
        /// combine themselves.
        /// </summary>
        [DispId(0x12)]
        int VersionBuild { get; }
        [DispId(13)]
        int VersionMajor { get; }
        [DispId(14)]
        int VersionMinor { get; }
    }
}
