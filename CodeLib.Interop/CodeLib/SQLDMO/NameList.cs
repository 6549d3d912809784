/*
 * Describes a COM collection of name strings. Items are read by index through Item, which is the
 * default member, or searched with FindName. The runtime uses _NewEnum to satisfy IEnumerable, so
 * foreach works over it.
 */
namespace CodeLib.SQLDMO
{
    using System;
    using System.Collections;
    using System.Drawing.Design;
    using System.Reflection;
    using System.Runtime.InteropServices;

    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsDual), TypeLibType(0x10c0), DefaultMember("Item"), Guid("10022406-E260-11CF-AE68-00AA004A34D5")]
    public interface NameList : IEnumerable
    {
        /// <summary>
        /// DispId 0 is the COM default-value ID, which matches the DefaultMember attribute. Index
        /// is typed object, so it travels as a VARIANT and each result comes back as a BSTR.
        /// </summary>
        [DispId(0)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Item(object Index);
        [DispId(102)]
        void Refresh();
        [DispId(105)]
        int FindName([MarshalAs(UnmanagedType.BStr)] string Name);

        /// <summary>
        /// DispId -4 is the standard COM enumerator ID. The runtime calls this getter when foreach
        /// asks IEnumerable.GetEnumerator for the enumerator.
        /// </summary>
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
