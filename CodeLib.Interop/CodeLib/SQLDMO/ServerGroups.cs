/*
 * Describes a COM collection of _ServerGroup objects with the same member layout and dispatch IDs
 * as RegisteredServers: Item at 0, Add at 100, Remove at 0x65 and Refresh at 0x66. It also has the
 * shared Application, Parent, Count, TypeOf and UserData members.
 */
namespace CodeLib.SQLDMO
{
    using System;
    using System.Collections;
    using System.Drawing.Design;
    using System.Reflection;
    using System.Runtime.InteropServices;

    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsDual), TypeLibType(0x10c0), Guid("10021803-E260-11CF-AE68-00AA004A34D5"), DefaultMember("Item")]
    public interface ServerGroups : IEnumerable
    {
        [DispId(0)]
        _ServerGroup Item(object ItemIndex);
        [DispId(100)]
        void Add(_ServerGroup Object);
        [DispId(0x65)]
        void Remove(object Index);
        [DispId(0x66)]
        void Refresh(object ReleaseMemberObjects);

        /// <summary>
        /// DispId -4 is the COM enumerator ID, and the runtime calls it when foreach asks for
        /// GetEnumerator.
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
