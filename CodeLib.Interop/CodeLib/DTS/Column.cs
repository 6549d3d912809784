/*
 * Declares the COM dual interface that describes one column: its name, ordinal, type code, size,
 * precision, scale, flags and nullability, plus its parent object and property collection.
 */
namespace CodeLib.DTS
{
    using System;
    using System.Runtime.InteropServices;

    [ComImport, TypeLibType(TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual), Guid("10020405-EB1C-11CF-AE6E-00AA004A34D5"), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface Column
    {
        /// <summary>
        /// ColumnID is an object without MarshalAs, so it travels as a VARIANT and can hold any
        /// automation type the server stores.
        /// </summary>
        [DispId(0x12)]
        object ColumnID { get; set; }
        [DispId(14)]
        int DataType { get; set; }
        [DispId(12)]
        int Flags { get; set; }
        [DispId(9)]
        string Name { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x11)]
        bool Nullable { [return: MarshalAs(UnmanagedType.VariantBool)] get; [param: MarshalAs(UnmanagedType.VariantBool)] set; }
        [DispId(0x10)]
        int NumericScale { get; set; }
        [DispId(11)]
        int Ordinal { get; set; }
        /// <summary>
        /// Parent is read-only and returns the owner only through the general IDTSStdObject
        /// interface.
        /// </summary>
        [DispId(2)]
        IDTSStdObject Parent { get; }
        [DispId(15)]
        int Precision { get; set; }
        [DispId(7)]
        Properties Properties { get; }
        [DispId(13)]
        int Size { get; set; }
    }
}
