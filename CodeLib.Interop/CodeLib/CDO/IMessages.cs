/*
 * Declares the COM collection interface of IMessage objects, indexed by integer position and
 * enumerated through the DispId -4 member.
 */
namespace CodeLib.CDO
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.InteropServices;

    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FOleAutomation), DefaultMember("Item"), Guid("CD000025-8B95-11D1-82DB-00C04FB1625D"), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IMessages : IEnumerable
    {
        /// <summary>
        /// DispId 0 together with DefaultMember makes Item the default member, so late-bound
        /// callers can index the collection directly.
        /// </summary>
        [DispId(0)]
        IMessage Item(int Index);
        [DispId(1)]
        int Count { get; }
        [DispId(2)]
        void Delete(int Index);
        [DispId(3)]
        void DeleteAll();
        [DispId(-4)]
        object _NewEnum { [return: MarshalAs(UnmanagedType.IUnknown)] get; }
        /// <summary>
        /// The argument has no MarshalAs, so it travels as a VARIANT, and the result comes back as
        /// a BSTR.
        /// </summary>
        [DispId(5)][return: MarshalAs(UnmanagedType.BStr)]
        string FileName(object var);
    }
}
