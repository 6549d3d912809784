/*
 * Declares the managed view of a COM dual interface for a package object, so .NET code can run it,
 * save and load it through a storage file, a repository or SQL Server, and read or set its
 * settings and child collections. Because it is marked ComImport, the runtime supplies no
 * implementation: a COM object obtained elsewhere is cast to this interface. Each call then goes
 * through the vtable, or through IDispatch using the member's DispId for late-bound callers.
 * Strings cross as BSTRs and bools as VARIANT_BOOLs wherever the attributes say so.
 */
using System;
using System.Reflection;
using System.Runtime.InteropServices;

namespace CodeLib.DTS
{
    /// <summary>
    /// The GUID must equal the interface ID the COM object exposes, or the cast to this interface
    /// fails at run time. DefaultMember names Steps, whose getter carries DispId 0, the dispatch ID
    /// COM uses for a default member. For ComImport interfaces the declaration order of members
    /// fixes the vtable slots, even where DispIds run out of sequence (106 comes after 113).
    /// Reordering, adding or removing members would therefore call the wrong slot.
    /// </summary>
    [Guid("10020205-eb1c-11cf-ae6e-00aa004a34d5"), DefaultMember("Steps"), ComImport, InterfaceType(ComInterfaceType.InterfaceIsDual), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    public interface _Package
    {
        /// <summary>
        /// No PreserveSig is set, so a failing HRESULT from the COM object surfaces as a .NET
        /// exception instead of a return code.
        /// </summary>
        [DispId(100)]
        void Execute();
        [DispId(101)]
        void SaveToStorageFile([MarshalAs(UnmanagedType.BStr)] string UNCFile, [MarshalAs(UnmanagedType.BStr)] string OwnerPassword, [MarshalAs(UnmanagedType.BStr)] string OperatorPassword, [In] ref object pVarPersistStgOfHost, [MarshalAs(UnmanagedType.VariantBool)] bool bReusePasswords);
        [DispId(102)]
        void SaveToRepository([MarshalAs(UnmanagedType.BStr)] string RepositoryServerName, [MarshalAs(UnmanagedType.BStr)] string RepositoryDatabaseName, [MarshalAs(UnmanagedType.BStr)] string RepositoryUserName, [MarshalAs(UnmanagedType.BStr)] string RepositoryUserPassword, DTSRepositoryStorageFlags Flags, [MarshalAs(UnmanagedType.BStr)] string CategoryID, [In] ref object pVarPersistStgOfHost);
        [DispId(103)]
        void RemoveFromRepository([MarshalAs(UnmanagedType.BStr)] string RepositoryServerName, [MarshalAs(UnmanagedType.BStr)] string RepositoryDatabaseName, [MarshalAs(UnmanagedType.BStr)] string RepositoryUserName, [MarshalAs(UnmanagedType.BStr)] string RepositoryUserPassword, [MarshalAs(UnmanagedType.BStr)] string PackageID, [MarshalAs(UnmanagedType.BStr)] string VersionID, [MarshalAs(UnmanagedType.BStr)] string PackageName, DTSRepositoryStorageFlags Flags);
        [DispId(104)]
        void LoadFromStorageFile([MarshalAs(UnmanagedType.BStr)] string UNCFile, [MarshalAs(UnmanagedType.BStr)] string Password, [MarshalAs(UnmanagedType.BStr)] string PackageID, [MarshalAs(UnmanagedType.BStr)] string VersionID, [MarshalAs(UnmanagedType.BStr)] string Name, [In] ref object pVarPersistStgOfHost);
        [DispId(105)]
        void LoadFromRepository([MarshalAs(UnmanagedType.BStr)] string RepositoryServerName, [MarshalAs(UnmanagedType.BStr)] string RepositoryDatabaseName, [MarshalAs(UnmanagedType.BStr)] string RepositoryUserName, [MarshalAs(UnmanagedType.BStr)] string RepositoryUserPassword, [MarshalAs(UnmanagedType.BStr)] string PackageID, [MarshalAs(UnmanagedType.BStr)] string VersionID, [MarshalAs(UnmanagedType.BStr)] string PackageName, DTSRepositoryStorageFlags Flags, [In] ref object pVarPersistStgOfHost);
        [DispId(111)]
        void UnInitialize();
        [DispId(112)]
        void SaveToSQLServer([MarshalAs(UnmanagedType.BStr)] string ServerName, [MarshalAs(UnmanagedType.BStr)] string ServerUserName, [MarshalAs(UnmanagedType.BStr)] string ServerPassword, DTSSQLServerStorageFlags Flags, [MarshalAs(UnmanagedType.BStr)] string PackageOwnerPassword, [MarshalAs(UnmanagedType.BStr)] string PackageOperatorPassword, [MarshalAs(UnmanagedType.BStr)] string PackageCategoryID, [In] ref object pVarPersistStgOfHost, [MarshalAs(UnmanagedType.VariantBool)] bool bReusePasswords);
        [DispId(113)]
        void LoadFromSQLServer([MarshalAs(UnmanagedType.BStr)] string ServerName, [MarshalAs(UnmanagedType.BStr)] string ServerUserName, [MarshalAs(UnmanagedType.BStr)] string ServerPassword, DTSSQLServerStorageFlags Flags, [MarshalAs(UnmanagedType.BStr)] string PackagePassword, [MarshalAs(UnmanagedType.BStr)] string PackageGuid, [MarshalAs(UnmanagedType.BStr)] string PackageVersionGuid, [MarshalAs(UnmanagedType.BStr)] string PackageName, [In] ref object pVarPersistStgOfHost);
        [DispId(106)]
        void RemoveFromSQLServer([MarshalAs(UnmanagedType.BStr)] string ServerName, [MarshalAs(UnmanagedType.BStr)] string ServerUserName, [MarshalAs(UnmanagedType.BStr)] string ServerPassword, DTSSQLServerStorageFlags Flags, [MarshalAs(UnmanagedType.BStr)] string PackageGuid, [MarshalAs(UnmanagedType.BStr)] string PackageVersionGuid, [MarshalAs(UnmanagedType.BStr)] string PackageName);
        [DispId(114)]
        void SaveAs([MarshalAs(UnmanagedType.BStr)] string NewName);
        /// <summary>
        /// All four values are out parameters filled in by the COM object. The comments BSTR is
        /// converted by the marshaler into a managed string.
        /// </summary>
        [DispId(115)]
        void GetDTSVersionInfo(out int VersionMajor, out int VersionMinor, out int VersionBuild, [MarshalAs(UnmanagedType.BStr)] out string VersionComments);
        /// <summary>
        /// Returns a BSTR and also writes a second value into LineageShort through an out
        /// parameter.
        /// </summary>
        [DispId(116)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetLastExecutionLineage(out int LineageShort);
        [DispId(117)]
        void StartPreparationForStepsExecutingOnMainThread();
        [DispId(118)]
        void EndPreparationForStepsExecutingOnMainThread();
        /// <summary>
        /// Getter and setter share one DispId, matching COM's propget/propput pair. The return
        /// MarshalAs applies only to the getter's value.
        /// </summary>
        bool AutoCommitTransaction { [DispId(0x1e)] [return: MarshalAs(UnmanagedType.VariantBool)] get; [DispId(0x1e)] set; }
        /// <summary>
        /// Only a getter exists, so the collection object cannot be replaced through this
        /// interface.
        /// </summary>
        Connections Connections { [DispId(11)] get; }
        /// <summary>
        /// A DateTime on a COM interface is marshaled as an OLE Automation DATE by default.
        /// </summary>
        DateTime CreationDate { [DispId(0x21)] get; }
        string CreatorComputerName { [DispId(0x20)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        string CreatorName { [DispId(0x1f)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        string Description { [DispId(0x15)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(0x15)] set; }
        bool FailOnError { [DispId(0x19)] [return: MarshalAs(UnmanagedType.VariantBool)] get; [DispId(0x19)] set; }
        DTSLineageOptions LineageOptions { [DispId(0x1b)] get; [DispId(0x1b)] set; }
        string LogFileName { [DispId(0x18)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(0x18)] set; }
        /// <summary>
        /// No range is checked on the managed side, and the value is passed to the COM object as
        /// given.
        /// </summary>
        int MaxConcurrentSteps { [DispId(0x23)] get; [DispId(0x23)] set; }
        string Name { [DispId(9)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(9)] set; }
        string PackageID { [DispId(0x14)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        DTSPackagePriorityClass PackagePriorityClass { [DispId(0x22)] get; [DispId(0x22)] set; }
        /// <summary>
        /// The parent is returned as IDTSStdObject and cannot be set from here.
        /// </summary>
        IDTSStdObject Parent { [DispId(2)] get; }
        Properties Properties { [DispId(7)] get; }
        DTSRepositoryMetadataOptions RepositoryMetadataOptions { [DispId(0x24)] get; [DispId(0x24)] set; }
        Steps Steps { [DispId(0)] get; }
        Tasks Tasks { [DispId(10)] get; }
        DTSIsolationLevel TransactionIsolationLevel { [DispId(0x1d)] get; [DispId(0x1d)] set; }
        bool UseOLEDBServiceComponents { [DispId(0x25)] [return: MarshalAs(UnmanagedType.VariantBool)] get; [DispId(0x25)] set; }
        bool UseTransaction { [DispId(0x1c)] [return: MarshalAs(UnmanagedType.VariantBool)] get; [DispId(0x1c)] set; }
        string VersionID { [DispId(0x1a)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        bool WriteCompletionStatusToNTEventLog { [DispId(0x17)] [return: MarshalAs(UnmanagedType.VariantBool)] get; [DispId(0x17)] set; }
    }
}
