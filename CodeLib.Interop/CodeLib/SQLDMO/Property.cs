/*
 * Describes one named COM property whose value is read and written through the untyped Value
 * member, which is the default member.
 */
namespace CodeLib.SQLDMO
{
    using System;
    using System.CodeDom.Compiler;
    using System.Drawing.Design;
    using System.Reflection;
    using System.Runtime.InteropServices;

    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsDual), DefaultMember("Value"), Guid("10020002-E260-11CF-AE68-00AA004A34D5"), TypeLibType(0x10c0)]
    public interface Property
    {
        [DispId(1)]
        _Application Application { get; }
        /// <summary>
        /// Get and Set are read-only booleans, not accessors. Each arrives as a VARIANT_BOOL, where
        /// COM true is -1, and is converted to bool.
        /// </summary>
        [DispId(0x0d)]
        bool Get { [return: MarshalAs(UnmanagedType.VariantBool)] get; }
        [DispId(11)]
        string Name { [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(2)]
        _IVSQLDMOStdObject Parent { get; }
        [DispId(7)]
        Properties Properties { get; }
        [DispId(14)]
        bool Set { [return: MarshalAs(UnmanagedType.VariantBool)] get; }
        [DispId(12)]
        int Type { get; }
        [DispId(4)]
        SQLDMO_OBJECT_TYPE TypeOf { get; }
        [DispId(3)]
        int UserData { get; set; }
        /// <summary>
        /// Value is an object that carries a VARIANT, so callers must cast or convert it to the
        /// concrete type themselves.
        /// </summary>
        [DispId(0)]
        object Value { get; set; }
    }
}
