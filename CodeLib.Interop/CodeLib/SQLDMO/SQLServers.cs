/*
 * Describes a COM collection of _SQLServer objects with two lookups: Item, the default member,
 * takes a VARIANT index, and ItemByID takes an integer. foreach runs through _NewEnum, and unlike
 * RegisteredServers the interface declares no Add or Remove.
 */
namespace CodeLib.SQLDMO
{
    using System;
    using System.Collections;
    using System.Drawing.Design;
    using System.Reflection;
    using System.Runtime.InteropServices;

    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsDual), TypeLibType(0x10c0), Guid("10020203-E260-11CF-AE68-00AA004A34D5"), DefaultMember("Item")]
    public interface SQLServers : IEnumerable
    {
        [DispId(0)]
        _SQLServer Item(object Index);
        [DispId(6)]
        _SQLServer ItemByID(int ID);

        [DispId(-4)]
        object _NewEnum { [return: MarshalAs(UnmanagedType.IUnknown)] get; }
        [DispId(1)]
        _Application Application { get; }
        [DispId(5)]
        int Count { get; }
        [DispId(2)]
        _IVSQLDMOStdObject Parent { get; }
        [DispId(4)]
        SQLDMO_OBJECT_TYPE TypeOf { get; }
        [DispId(3)]
        int UserData { get; set; }
    }
}
