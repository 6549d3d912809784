/*
 * Declares a late-bound COM interface through which managed code reads and sets a package object's
 * settings, reaches its child collections, and runs, saves, loads or removes it. Every member is
 * reached through IDispatch: the runtime passes each member's DispId to Invoke rather than using a
 * vtable slot, so the DispId values bind a call, not the declaration order. Strings cross as BSTRs
 * and booleans as VARIANT_BOOLs, per the MarshalAs attributes. The interface holds no state of its
 * own; each call acts on whichever COM instance the caller has cast to it.
 */
using System;
using System.Reflection;
using System.Runtime.InteropServices;

namespace CodeLib.DTS
{



	/// <summary>
	/// ComImport with a fixed Guid means the runtime never creates this type itself; a reference
	/// must come from a COM object that answers for this interface ID. DefaultMember names Steps,
	/// which carries DispId 0, so default-member access resolves to the step collection.
	/// </summary>
	[Guid("10020207-EB1C-11CF-AE6E-00AA004A34D5")]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[DefaultMember("Steps")]
	[TypeLibType(4288)]
	[ComImport]
	public interface _Package2
	{
		/// <summary>
		/// Read/write properties reuse one DispId for get and set; Invoke tells them apart by its
		/// property-get or property-put flag, so both accessors must keep the same number.
		/// </summary>
		bool AutoCommitTransaction
		{
			// VariantBool marshals true as -1 and false as 0 on the COM side.
			[return: MarshalAs(UnmanagedType.VariantBool)]
			[DispId(30)]
			get;
			[DispId(30)]
			set;
		}

		/// <summary>
		/// Has no setter, so callers cannot replace the collection through this interface.
		/// </summary>
		Connections Connections
		{
			[DispId(11)]
			get;
		}

		/// <summary>
		/// With no MarshalAs, DateTime crosses as an OLE Automation DATE value.
		/// </summary>
		DateTime CreationDate
		{
			[DispId(33)]
			get;
		}

		string CreatorComputerName
		{
			[return: MarshalAs(UnmanagedType.BStr)]
			[DispId(32)]
			get;
		}

		string CreatorName
		{
			[return: MarshalAs(UnmanagedType.BStr)]
			[DispId(31)]
			get;
		}

		string Description
		{
			[DispId(21)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(21)]
			set;
		}

		bool ExplicitGlobalVariables
		{
			[return: MarshalAs(UnmanagedType.VariantBool)]
			[DispId(44)]
			get;
			[DispId(44)]
			set;
		}

		bool FailOnError
		{
			[return: MarshalAs(UnmanagedType.VariantBool)]
			[DispId(25)]
			get;
			[DispId(25)]
			set;
		}

		bool FailPackageOnLogFailure
		{
			[return: MarshalAs(UnmanagedType.VariantBool)]
			[DispId(43)]
			get;
			[DispId(43)]
			set;
		}

		/// <summary>
		/// Enum-typed properties pass the enum's underlying integer; nothing on the managed side
		/// checks that the value is a defined member.
		/// </summary>
		DTSLineageOptions LineageOptions
		{
			[DispId(27)]
			get;
			[DispId(27)]
			set;
		}

		string LogFileName
		{
			[return: MarshalAs(UnmanagedType.BStr)]
			[DispId(24)]
			get;
			[DispId(24)]
			set;
		}

		DTSSQLServerStorageFlags LogServerFlags
		{
			[DispId(42)]
			get;
			[DispId(42)]
			set;
		}

		string LogServerName
		{
			[return: MarshalAs(UnmanagedType.BStr)]
			[DispId(39)]
			get;
			[DispId(39)]
			set;
		}

		/// <summary>
		/// Password properties, like the password parameters of the save and load methods below,
		/// are plain managed strings marshalled as BSTRs.
		/// </summary>
		string LogServerPassword
		{
			[return: MarshalAs(UnmanagedType.BStr)]
			[DispId(41)]
			get;
			[DispId(41)]
			set;
		}

		string LogServerUserName
		{
			[return: MarshalAs(UnmanagedType.BStr)]
			[DispId(40)]
			get;
			[DispId(40)]
			set;
		}

		bool LogToSQLServer
		{
			[return: MarshalAs(UnmanagedType.VariantBool)]
			[DispId(38)]
			get;
			[DispId(38)]
			set;
		}

		/// <summary>
		/// Plain int passed as a 32-bit value, with no range check on the managed side.
		/// </summary>
		int MaxConcurrentSteps
		{
			[DispId(35)]
			get;
			[DispId(35)]
			set;
		}

		string Name
		{
			[return: MarshalAs(UnmanagedType.BStr)]
			[DispId(9)]
			get;
			[DispId(9)]
			set;
		}

		/// <summary>
		/// Get-only values such as NestedExecutionLevel, PackageID and VersionID can be read but
		/// not assigned through this interface.
		/// </summary>
		int NestedExecutionLevel
		{
			[DispId(46)]
			get;
		}

		string PackageID
		{
			[return: MarshalAs(UnmanagedType.BStr)]
			[DispId(20)]
			get;
		}

		DTSPackagePriorityClass PackagePriorityClass
		{
			[DispId(34)]
			get;
			[DispId(34)]
			set;
		}

		DTSPackageType PackageType
		{
			[DispId(45)]
			get;
			[DispId(45)]
			set;
		}

		IDTSStdObject Parent
		{
			[DispId(2)]
			get;
		}

		Properties Properties
		{
			[DispId(7)]
			get;
		}

		DTSRepositoryMetadataOptions RepositoryMetadataOptions
		{
			[DispId(36)]
			get;
			[DispId(36)]
			set;
		}

		/// <summary>
		/// DispId 0 is the dispatch default-value id, which is why the interface's DefaultMember
		/// attribute points here.
		/// </summary>
		CodeLib.DTS.Steps Steps
		{
			[DispId(0)]
			get;
		}

		CodeLib.DTS.Tasks Tasks
		{
			[DispId(10)]
			get;
		}

		DTSIsolationLevel TransactionIsolationLevel
		{
			[DispId(29)]
			get;
			[DispId(29)]
			set;
		}

		bool UseOLEDBServiceComponents
		{
			[return: MarshalAs(UnmanagedType.VariantBool)]
			[DispId(37)]
			get;
			[DispId(37)]
			set;
		}

		bool UseTransaction
		{
			[return: MarshalAs(UnmanagedType.VariantBool)]
			[DispId(28)]
			get;
			[DispId(28)]
			set;
		}

		string VersionID
		{
			[return: MarshalAs(UnmanagedType.BStr)]
			[DispId(26)]
			get;
		}

		bool WriteCompletionStatusToNTEventLog
		{
			[return: MarshalAs(UnmanagedType.VariantBool)]
			[DispId(23)]
			get;
			[DispId(23)]
			set;
		}

		/// <summary>
		/// Method DispIds start at 100 and skip numbers; because calls bind by DispId, methods may
		/// sit in any order, as RemoveFromSQLServer (106) does after 113, but no number may change.
		/// </summary>
		[DispId(100)]
		void Execute();
		/// <summary>
		/// pVarPersistStgOfHost is passed by ref as a VARIANT, so the callee can read and replace
		/// it; callers must supply an object variable, which may hold null.
		/// </summary>
		[DispId(101)]
		void SaveToStorageFile([In][MarshalAs(UnmanagedType.BStr)] string UNCFile, [In][MarshalAs(UnmanagedType.BStr)] string OwnerPassword, [In][MarshalAs(UnmanagedType.BStr)] string OperatorPassword, [In] ref object pVarPersistStgOfHost, [In][MarshalAs(UnmanagedType.VariantBool)] bool bReusePasswords);
		/// <summary>
		/// Dispatch arguments are matched by position, so reordering these parameters would hand
		/// values to the wrong arguments.
		/// </summary>
		[DispId(102)]
		void SaveToRepository([In][MarshalAs(UnmanagedType.BStr)] string RepositoryServerName, [In][MarshalAs(UnmanagedType.BStr)] string RepositoryDatabaseName, [In][MarshalAs(UnmanagedType.BStr)] string RepositoryUserName, [In][MarshalAs(UnmanagedType.BStr)] string RepositoryUserPassword, DTSRepositoryStorageFlags Flags, [In][MarshalAs(UnmanagedType.BStr)] string CategoryID, [In] ref object pVarPersistStgOfHost);
		[DispId(103)]
		void RemoveFromRepository([In][MarshalAs(UnmanagedType.BStr)] string RepositoryServerName, [In][MarshalAs(UnmanagedType.BStr)] string RepositoryDatabaseName, [In][MarshalAs(UnmanagedType.BStr)] string RepositoryUserName, [In][MarshalAs(UnmanagedType.BStr)] string RepositoryUserPassword, [In][MarshalAs(UnmanagedType.BStr)] string PackageID, [In][MarshalAs(UnmanagedType.BStr)] string VersionID, [In][MarshalAs(UnmanagedType.BStr)] string PackageName, DTSRepositoryStorageFlags Flags);
		[DispId(104)]
		void LoadFromStorageFile([In][MarshalAs(UnmanagedType.BStr)] string UNCFile, [In][MarshalAs(UnmanagedType.BStr)] string Password, [In][MarshalAs(UnmanagedType.BStr)] string PackageID, [In][MarshalAs(UnmanagedType.BStr)] string VersionID, [In][MarshalAs(UnmanagedType.BStr)] string Name, [In] ref object pVarPersistStgOfHost);
		[DispId(105)]
		void LoadFromRepository([In][MarshalAs(UnmanagedType.BStr)] string RepositoryServerName, [In][MarshalAs(UnmanagedType.BStr)] string RepositoryDatabaseName, [In][MarshalAs(UnmanagedType.BStr)] string RepositoryUserName, [In][MarshalAs(UnmanagedType.BStr)] string RepositoryUserPassword, [In][MarshalAs(UnmanagedType.BStr)] string PackageID, [In][MarshalAs(UnmanagedType.BStr)] string VersionID, [In][MarshalAs(UnmanagedType.BStr)] string PackageName, DTSRepositoryStorageFlags Flags, [In] ref object pVarPersistStgOfHost);
		[DispId(111)]
		void UnInitialize();
		[DispId(112)]
		void SaveToSQLServer([In][MarshalAs(UnmanagedType.BStr)] string ServerName, [In][MarshalAs(UnmanagedType.BStr)] string ServerUserName, [In][MarshalAs(UnmanagedType.BStr)] string ServerPassword, DTSSQLServerStorageFlags Flags, [In][MarshalAs(UnmanagedType.BStr)] string PackageOwnerPassword, [In][MarshalAs(UnmanagedType.BStr)] string PackageOperatorPassword, [In][MarshalAs(UnmanagedType.BStr)] string PackageCategoryID, [In] ref object pVarPersistStgOfHost, [In][MarshalAs(UnmanagedType.VariantBool)] bool bReusePasswords);
		/// <summary>
		/// The package GUID and version GUID travel as BSTR strings, not as Guid values.
		/// </summary>
		[DispId(113)]
		void LoadFromSQLServer([In][MarshalAs(UnmanagedType.BStr)] string ServerName, [In][MarshalAs(UnmanagedType.BStr)] string ServerUserName, [In][MarshalAs(UnmanagedType.BStr)] string ServerPassword, DTSSQLServerStorageFlags Flags, [In][MarshalAs(UnmanagedType.BStr)] string PackagePassword, [In][MarshalAs(UnmanagedType.BStr)] string PackageGuid, [In][MarshalAs(UnmanagedType.BStr)] string PackageVersionGuid, [In][MarshalAs(UnmanagedType.BStr)] string PackageName, [In] ref object pVarPersistStgOfHost);
		[DispId(106)]
		void RemoveFromSQLServer([In][MarshalAs(UnmanagedType.BStr)] string ServerName, [In][MarshalAs(UnmanagedType.BStr)] string ServerUserName, [In][MarshalAs(UnmanagedType.BStr)] string ServerPassword, DTSSQLServerStorageFlags Flags, [In][MarshalAs(UnmanagedType.BStr)] string PackageGuid, [In][MarshalAs(UnmanagedType.BStr)] string PackageVersionGuid, [In][MarshalAs(UnmanagedType.BStr)] string PackageName);
		[DispId(114)]
		void SaveAs([In][MarshalAs(UnmanagedType.BStr)] string NewName);
		/// <summary>
		/// All four results come back through out parameters; the method itself returns nothing.
		/// </summary>
		[DispId(115)]
		void GetDTSVersionInfo(out int VersionMajor, out int VersionMinor, out int VersionBuild, [Out][MarshalAs(UnmanagedType.BStr)] out string VersionComments);
		/// <summary>
		/// Returns a string and also fills the int out parameter LineageShort, so one call yields
		/// both values.
		/// </summary>
		[return: MarshalAs(UnmanagedType.BStr)]
		[DispId(116)]
		string GetLastExecutionLineage(out int LineageShort);
		/// <summary>
		/// Neither this nor EndPreparationForStepsExecutingOnMainThread takes arguments or returns
		/// a value, so any effect of calling them lives only inside the COM object.
		/// </summary>
		[DispId(117)]
		void StartPreparationForStepsExecutingOnMainThread();
		[DispId(118)]
		void EndPreparationForStepsExecutingOnMainThread();
		/// <summary>
		/// Each As variant adds a leading NewName and otherwise keeps the parameter list of
		/// SaveToSQLServer, SaveToStorageFile or SaveToRepository in the same order.
		/// </summary>
		[DispId(120)]
		void SaveToSQLServerAs([In][MarshalAs(UnmanagedType.BStr)] string NewName, [In][MarshalAs(UnmanagedType.BStr)] string ServerName, [In][MarshalAs(UnmanagedType.BStr)] string ServerUserName, [In][MarshalAs(UnmanagedType.BStr)] string ServerPassword, DTSSQLServerStorageFlags Flags, [In][MarshalAs(UnmanagedType.BStr)] string PackageOwnerPassword, [In][MarshalAs(UnmanagedType.BStr)] string PackageOperatorPassword, [In][MarshalAs(UnmanagedType.BStr)] string PackageCategoryID, [In] ref object pVarPersistStgOfHost, [In][MarshalAs(UnmanagedType.VariantBool)] bool bReusePasswords);
		[DispId(121)]
		void SaveToStorageFileAs([In][MarshalAs(UnmanagedType.BStr)] string NewName, [In][MarshalAs(UnmanagedType.BStr)] string UNCFile, [In][MarshalAs(UnmanagedType.BStr)] string OwnerPassword, [In][MarshalAs(UnmanagedType.BStr)] string OperatorPassword, [In] ref object pVarPersistStgOfHost, [In][MarshalAs(UnmanagedType.VariantBool)] bool bReusePasswords);
		[DispId(122)]
		void SaveToRepositoryAs([In][MarshalAs(UnmanagedType.BStr)] string NewName, [In][MarshalAs(UnmanagedType.BStr)] string RepositoryServerName, [In][MarshalAs(UnmanagedType.BStr)] string RepositoryDatabaseName, [In][MarshalAs(UnmanagedType.BStr)] string RepositoryUserName, [In][MarshalAs(UnmanagedType.BStr)] string RepositoryUserPassword, DTSRepositoryStorageFlags Flags, [In][MarshalAs(UnmanagedType.BStr)] string CategoryID, [In] ref object pVarPersistStgOfHost);
	}
}
