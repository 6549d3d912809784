/*
 * Declares a managed view of a COM dual interface, identified by the GUID on the declaration,
 * through which a data source is opened from or saved to a URL or another COM object. Early-bound
 * calls go through the COM vtable in declared member order, while late-bound IDispatch callers use
 * the DispId values; both must match the server's definition.
 */
namespace CodeLib.CDO
{
    using CodeLib.ADODB;
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ComImport means no managed implementation exists, and the runtime reaches this type by
    /// querying the COM object for the GUID. Declaration order fixes vtable slots: the six methods
    /// come first, then IsDirty's getter and setter, then Source, SourceClass and SourceURL,
    /// regardless of their DispIds. Reordering or inserting members would call the wrong slot.
    /// </summary>
    [ComImport, Guid("CD000029-8B95-11D1-82DB-00C04FB1625D"), TypeLibType(TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IDataSource
    {
        /// <summary>
        /// Source is passed as a raw IUnknown pointer, whereas the URL-based methods below take an
        /// IDispatch connection and BSTR strings.
        /// </summary>
        [DispId(0xfb)]
        void SaveToObject([MarshalAs(UnmanagedType.IUnknown)] object Source, [MarshalAs(UnmanagedType.BStr)] string InterfaceName);
        [DispId(0xfc)]
        void OpenObject([MarshalAs(UnmanagedType.IUnknown)] object Source, [MarshalAs(UnmanagedType.BStr)] string InterfaceName);
        [DispId(0xfd)]
        void SaveTo([MarshalAs(UnmanagedType.BStr)] string SourceURL, [MarshalAs(UnmanagedType.IDispatch)] object ActiveConnection, ConnectModeEnum Mode, RecordCreateOptionsEnum CreateOptions, RecordOpenOptionsEnum Options, [MarshalAs(UnmanagedType.BStr)] string UserName, [MarshalAs(UnmanagedType.BStr)] string Password);
        [DispId(0xfe)]
        void Open([MarshalAs(UnmanagedType.BStr)] string SourceURL, [MarshalAs(UnmanagedType.IDispatch)] object ActiveConnection, ConnectModeEnum Mode, RecordCreateOptionsEnum CreateOptions, RecordOpenOptionsEnum Options, [MarshalAs(UnmanagedType.BStr)] string UserName, [MarshalAs(UnmanagedType.BStr)] string Password);
        [DispId(0xff)]
        void Save();
        [DispId(0x100)]
        void SaveToContainer([MarshalAs(UnmanagedType.BStr)] string ContainerURL, [MarshalAs(UnmanagedType.IDispatch)] object ActiveConnection, ConnectModeEnum Mode, RecordCreateOptionsEnum CreateOptions, RecordOpenOptionsEnum Options, [MarshalAs(UnmanagedType.BStr)] string UserName, [MarshalAs(UnmanagedType.BStr)] string Password);
        /// <summary>
        /// VariantBool marshals as a 16-bit VARIANT_BOOL, where true is -1 and false is 0, not as a
        /// 4-byte BOOL.
        /// </summary>
        [DispId(0xd1)]
        bool IsDirty { [return: MarshalAs(UnmanagedType.VariantBool)] get; [param: MarshalAs(UnmanagedType.VariantBool)] set; }
        [DispId(0xd0)]
        object Source { [return: MarshalAs(UnmanagedType.IUnknown)] get; }
        [DispId(0xcf)]
        string SourceClass { [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// DispId 210 is 0xd2, one above IsDirty's 0xd1, even though it is written in decimal.
        /// </summary>
        [DispId(210)]
        string SourceURL { [return: MarshalAs(UnmanagedType.BStr)] get; }
    }
}
