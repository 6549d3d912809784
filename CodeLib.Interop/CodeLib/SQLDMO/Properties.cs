/*
 * Describes a COM collection of Property objects, read by index or walked with foreach through
 * _NewEnum. Property.Properties returns this same type.
 */
namespace CodeLib.SQLDMO
{
    using System;
    using System.Collections;
    using System.Drawing.Design;
    using System.Reflection;
    using System.Runtime.InteropServices;

    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsDual), DefaultMember("Item"), TypeLibType(0x10c0), Guid("10020001-E260-11CF-AE68-00AA004A34D5")]
    public interface Properties : IEnumerable
    {
        /// <summary>
        /// Index is an object carried as a VARIANT, and Item is the default member through DispId
        /// 0.
        /// </summary>
        [DispId(0)]
        Property Item(object Index);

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
