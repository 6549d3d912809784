/*
 * Declares the COM dual interface for a connection definition. Provider, data source, catalog,
 * credentials, timeout and reuse settings are read and written as properties, and
 * AcquireConnection and ReleaseConnection are the methods that act on the connection itself.
 * Connected, InUse, InTransaction, LastOwnerTaskName, ProviderID and UDLPath have only getters.
 * Declaration order, not DispId, sets the vtable slots, so members must stay in this order.
 */
namespace CodeLib.DTS
{
    using System;
    using System.ComponentModel;
    using System.Runtime.InteropServices;

    [ComImport, Guid("10020C06-EB1C-11CF-AE6E-00AA004A34D5"), TypeLibType(TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface Connection
    {
        /// <summary>
        /// The task name is sent as a BSTR, and the result is a raw IUnknown that callers must
        /// query for a usable interface themselves.
        /// </summary>
        [DispId(0x66)][return: MarshalAs(UnmanagedType.IUnknown)]
        object AcquireConnection([MarshalAs(UnmanagedType.BStr)] string TaskName);
        [DispId(0x67)]
        void ReleaseConnection();
        [DispId(0x16)]
        string Catalog { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        /// <summary>
        /// VARIANT_BOOL marshaling applies to every bool member here, and Connected has only a
        /// getter.
        /// </summary>
        [DispId(13)]
        bool Connected { [return: MarshalAs(UnmanagedType.VariantBool)] get; }
        [DispId(12)]
        bool ConnectImmediate { [return: MarshalAs(UnmanagedType.VariantBool)] get; [param: MarshalAs(UnmanagedType.VariantBool)] set; }
        [DispId(15)]
        OleDBProperties ConnectionProperties { get; }
        /// <summary>
        /// ConnectionTimeout and ID are plain 32-bit integers with both a getter and a setter.
        /// </summary>
        [DispId(20)]
        int ConnectionTimeout { get; set; }
        [DispId(0x11)]
        string DataSource { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x18)]
        string Description { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(10)]
        int ID { get; set; }
        [DispId(0x19)]
        bool InTransaction { [return: MarshalAs(UnmanagedType.VariantBool)] get; }
        [DispId(14)]
        bool InUse { [return: MarshalAs(UnmanagedType.VariantBool)] get; }
        [DispId(0x10)]
        string LastOwnerTaskName { [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(9)]
        string Name { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(2)]
        IDTSStdObject Parent { get; }
        [DispId(0x13)]
        string Password { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(7)]
        Properties Properties { get; }
        [DispId(0x15)]
        string ProviderID { [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(11)]
        bool Reusable { [return: MarshalAs(UnmanagedType.VariantBool)] get; [param: MarshalAs(UnmanagedType.VariantBool)] set; }
        /// <summary>
        /// UDLPath has only a getter here, whereas Connection2 also declares a setter.
        /// </summary>
        [DispId(0x1b)]
        string UDLPath { [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x1a)]
        bool UseDSL { [return: MarshalAs(UnmanagedType.VariantBool)] get; [param: MarshalAs(UnmanagedType.VariantBool)] set; }
        [DispId(0x12)]
        string UserID { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x17)]
        bool UseTrustedConnection { [return: MarshalAs(UnmanagedType.VariantBool)] get; [param: MarshalAs(UnmanagedType.VariantBool)] set; }
    }
}
