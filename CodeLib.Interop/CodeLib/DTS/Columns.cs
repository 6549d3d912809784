/*
 * Declares the COM collection of Column objects, which can be looked up, added, inserted, removed,
 * and created by name and ordinal.
 */
namespace CodeLib.DTS
{
    using System;
    using System.Reflection;
    using System.Runtime.InteropServices;
    using System.Collections;

    [ComImport, DefaultMember("Item"), Guid("10020402-EB1C-11CF-AE6E-00AA004A34D5"), InterfaceType(ComInterfaceType.InterfaceIsDual), TypeLibType(TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface Columns : IEnumerable
    {
        /// <summary>
        /// Index and Position are VARIANTs, so the server, not this declaration, decides which
        /// kinds of key it accepts.
        /// </summary>
        [DispId(0)]
        Column Item(object Index);
        [DispId(100)]
        void Add(Column Object);
        [DispId(0x65)]
        void Remove(object Index);
        [DispId(0x66)]
        void Insert(object Position, Column Object);
        /// <summary>
        /// New returns the Column it creates, while AddColumn takes the same arguments and returns
        /// nothing.
        /// </summary>
        [DispId(0x67)]
        Column New([MarshalAs(UnmanagedType.BStr)] string Name, int Ordinal);
        [DispId(0x68)]
        void AddColumn([MarshalAs(UnmanagedType.BStr)] string Name, int Ordinal);
        /// <summary>
        /// DispId -4 is the standard COM enumerator identifier, and the enumerator arrives as a raw
        /// IUnknown.
        /// </summary>
        [DispId(-4)]
        object _NewEnum { [return: MarshalAs(UnmanagedType.IUnknown)] get; }
        [DispId(5)]
        int Count { get; }
        [DispId(2)]
        IDTSStdObject Parent { get; }
    }
}
