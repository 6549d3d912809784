/*
 * Declares late-bound COM interfaces for the DTS object model: three collections (Steps, Tasks,
 * Transformations) and the items they hold (Step2, Task, Transformation, Transformation2). Every
 * interface is ComImport with InterfaceIsIDispatch, so each call goes through IDispatch by the
 * DispId on its member, and each interface's GUID is what the runtime asks for when a COM object
 * is cast to it. A caller gets a collection, reads items through Item or enumeration, and creates,
 * adds, inserts or removes entries. Strings, bools, dates and object arguments take OLE Automation
 * types (BSTR, VARIANT_BOOL, DATE, VARIANT).
 */
namespace CodeLib.DTS
{
	using System;
	using System.Runtime.InteropServices;
	using System.Collections;
	using System.Reflection;

	/// <summary>
	/// The package steps.
	/// </summary>
	[ComImport,
	 Guid("10020302-EB1C-11CF-AE6E-00AA004A34D5"),
	 TypeLibType((short) 0x10c0),
	 InterfaceType(ComInterfaceType.InterfaceIsIDispatch),
	 DefaultMember("Item")]
	public interface Steps : IEnumerable
	{
		/// <summary>
		/// DispId -4 is the standard OLE Automation enumerator id. Because Steps derives from
		/// IEnumerable, a foreach over a Steps object is served by this member, which returns an
		/// IEnumVARIANT.
		/// </summary>
		[DispId(-4)]
		object _NewEnum
		{
			// Returned as a raw IUnknown rather than IDispatch, since an enumerator object only
			// needs to answer QueryInterface for IEnumVARIANT.
			[return: MarshalAs(UnmanagedType.IUnknown)]
            get;
		}
		[DispId(2)]
		IDTSStdObject Parent
		{
			get;
		}
		[DispId(5)]
		int Count
		{
			get;
		}
		/// <summary>
		/// DispId 0 is the dispatch default value, which matches DefaultMember("Item") on the
		/// interface. Index is object, so it is passed as a VARIANT, and the COM side decides which
		/// index types it accepts.
		/// </summary>
		[DispId(0)]
		Step Item(
			object Index);
		[DispId(100)]
		void Add(
			Step Object);
		/// <summary>
		/// Remove and Insert also take VARIANT positions. Their ids 0x65 and 0x66 (101 and 102)
		/// follow Add at 100.
		/// </summary>
		[DispId(0x65)]
		void Remove(
			object Index);
		[DispId(0x66)]
		void Insert(
			object Position,
			Step Object);
		/// <summary>
		/// Unlike Tasks.New and Transformations.New, this New takes no identifier argument and uses
		/// DispId 0x67.
		/// </summary>
		[DispId(0x67)]
		Step New();
	}

	/// <summary>
	/// The package step.
	/// </summary>
	[ComImport(),
	 Guid("10020306-EB1C-11CF-AE6E-00AA004A34D5"),
	 TypeLibType((short) 0x10c0),
	 InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface Step2 
	{
		[DispId(7)]
		Properties Properties
		{
			get;
		}
		[DispId(9)]
		string Name
		{
			// With BStr the marshaler converts between a .NET string and a COM BSTR and frees the
			// temporary BSTR. Every string member in these interfaces uses the same pattern.
			[return: MarshalAs(UnmanagedType.BStr)]
            get;
			[param: MarshalAs(UnmanagedType.BStr)]
            set;
		}
		[DispId(2)]
		IDTSStdObject Parent
		{
			get;
		}
		/// <summary>
		/// ExecutionStatus is settable, while ExecutionResult below is read-only.
		/// </summary>
		[DispId(11)]
		DTSStepExecStatus ExecutionStatus
		{
			get;
			set;
		}
		[DispId(12)]
		DTSStepExecResult ExecutionResult
		{
			get;
		}
		[DispId(13)]
		string TaskName
		{
			[return: MarshalAs(UnmanagedType.BStr)]
            get;
			[param: MarshalAs(UnmanagedType.BStr)]
            set;
		}
		/// <summary>
		/// VariantBool marshals as a 16-bit VARIANT_BOOL, where -1 is true and 0 is false. Every
		/// bool member here repeats this on both get and set, so the COM side never sees a 4-byte
		/// Win32 BOOL.
		/// </summary>
		[DispId(14)]
		bool CommitSuccess
		{
			[return: MarshalAs(UnmanagedType.VariantBool)]
            get;
			[param: MarshalAs(UnmanagedType.VariantBool)]
            set;
		}
		[DispId(15)]
		bool RollbackFailure
		{
			[return: MarshalAs(UnmanagedType.VariantBool)]
            get;
			[param: MarshalAs(UnmanagedType.VariantBool)]
            set;
		}
		[DispId(16)]
		string ActiveXScript
		{
			[return: MarshalAs(UnmanagedType.BStr)]
            get;
			[param: MarshalAs(UnmanagedType.BStr)]
            set;
		}
		[DispId(17)]
		string ScriptLanguage
		{
			[return: MarshalAs(UnmanagedType.BStr)]
            get;
			[param: MarshalAs(UnmanagedType.BStr)]
            set;
		}
		[DispId(18)]
		DTSStepRelativePriority RelativePriority
		{
			get;
			set;
		}
		[DispId(19)]
		bool CloseConnection
		{
			[return: MarshalAs(UnmanagedType.VariantBool)]
            get;
			[param: MarshalAs(UnmanagedType.VariantBool)]
            set;
		}
        /// <summary>
        /// Function name for an ActiveX step that is not scripted.
        /// </summary>
		[DispId(20)]
		string FunctionName
		{
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
			[param: MarshalAs(UnmanagedType.BStr)]
            set;
		}
        /// <summary>
        /// Should the global variables added as a reference when step 
        /// script is loaded.
        /// </summary>
		[DispId(21)]
		bool AddGlobalVariables
		{
                [return: MarshalAs(UnmanagedType.VariantBool)]
                get;
			[param: MarshalAs(UnmanagedType.VariantBool)]
            set;
		}
        /// <summary>
        /// Should the script run in the DTS main thread.
        /// </summary>
		[DispId(22)]
		bool ExecuteInMainThread
		{
            [return: MarshalAs(UnmanagedType.VariantBool)]
            get;
			[param: MarshalAs(UnmanagedType.VariantBool)]
            set;
		}
		[DispId(23)]
		bool IsPackageDSORowset
		{
			[return: MarshalAs(UnmanagedType.VariantBool)]
            get;
			[param: MarshalAs(UnmanagedType.VariantBool)]
            set;
		}
		[DispId(24)]
		string Description
		{
			[return: MarshalAs(UnmanagedType.BStr)]
            get;
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
		}
        /// <summary>
        /// Should JoinTransaction be called with IUnknown of the Transaction.
        /// </summary>
		[DispId(25)]
		bool JoinTransactionIfPresent
		{
			[return: MarshalAs(UnmanagedType.VariantBool)]
            get;
			[param: MarshalAs(UnmanagedType.VariantBool)]
            set;
		}
        /// <summary>
        /// The start time of the step.
        /// </summary>
		[DispId(26)]
		DateTime StartTime
		{
			// A DateTime on a COM interface marshals by default as an OLE DATE, a double counting
			// days from the OLE epoch.
			get;
		}
        /// <summary>
        /// The finish time of the step.
        /// </summary>
		[DispId(27)]
		DateTime FinishTime
		{
			get;
		}
        /// <summary>
        /// The duration of the step.
        /// </summary>
		[DispId(28)]
		double ExecutionTime
		{
			// ExecutionTime is a plain double, with no unit given by the declaration.
			get;
		}
        /// <summary>
        /// Is the step disabled for execution.
        /// </summary>
		[DispId(29)]
		bool DisableStep
		{
			[return: MarshalAs(UnmanagedType.VariantBool)]
            get;
			[param: MarshalAs(UnmanagedType.VariantBool)]
            set;
		}
        /// <summary>
        /// Should the package fail if the task fails.
        /// </summary>
		[DispId(30)]
		bool FailPackageOnError
		{
			[return: MarshalAs(UnmanagedType.VariantBool)]
            get;
			[param: MarshalAs(UnmanagedType.VariantBool)]
            set;
		}
		/// <summary>
		/// DispIds are scoped per dispinterface, so Execute at 100 does not clash with Add at 100
		/// on the collections.
		/// </summary>
		[DispId(100)]
		void Execute();
		/// <summary>
		/// All six values come back as out parameters in the order declared. The string outputs are
		/// BSTRs that the marshaler converts and releases.
		/// </summary>
		[DispId(101)]
		void GetExecutionErrorInfo(
			out int pErrorCode,
			[MarshalAs(UnmanagedType.BStr)] out string pbstrSource,
			[MarshalAs(UnmanagedType.BStr)] out string pbstrDescription,
			[MarshalAs(UnmanagedType.BStr)] out string pbstrHelpFile,
			out int pHelpContext,
			[MarshalAs(UnmanagedType.BStr)] out string pbstrIDofInterfaceWithError);
	}

    /// <summary>
    /// The package task.
    /// </summary>
	[ComImport(),
	 Guid("10020906-EB1C-11CF-AE6E-00AA004A34D5"),
	 TypeLibType((short) 0x10c0),
	 InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface Task 
	{
		[DispId(2)]
		IDTSStdObject Parent
		{
			get;
		}
		[DispId(7)]
		Properties Properties
		{
			get;
		}
		[DispId(9)]
		string Name
		{
			[return: MarshalAs(UnmanagedType.BStr)]
            get;
			[param: MarshalAs(UnmanagedType.BStr)]
            set;
		}
		[DispId(10)]
		string Description
		{
			[return: MarshalAs(UnmanagedType.BStr)]
            get;
			[param: MarshalAs(UnmanagedType.BStr)]
            set;
		}
		[DispId(11)]
		CustomTask CustomTask
		{
			get;
		}
		[DispId(12)]
		string CustomTaskID
		{
			[return: MarshalAs(UnmanagedType.BStr)]
            get;
		}
		/// <summary>
		/// The three package arguments are passed as IDispatch pointers. With [In, Out] ref, the
		/// caller's DTSTaskExecResult is sent in and whatever value the callee writes is copied
		/// back into the same variable.
		/// </summary>
		void Execute(
			[MarshalAs(UnmanagedType.IDispatch)] object pPackage,
			[MarshalAs(UnmanagedType.IDispatch)] object pPackageEvents,
			[MarshalAs(UnmanagedType.IDispatch)] object pPackageLog,
			[In, Out] ref DTSTaskExecResult pTaskResult);
	}
	/// <summary>
	/// The package tasks.
	/// </summary>
	[ComImport,
	 Guid("10020905-EB1C-11CF-AE6E-00AA004A34D5"),
	 TypeLibType((short) 0x10c0),
	 DefaultMember("Item"),
	 InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface Tasks : IEnumerable
	{
		[DispId(-4)]
		object _NewEnum
		{
			[return: MarshalAs(UnmanagedType.IUnknown)]
            get;
		}
		[DispId(2)]
		IDTSStdObject Parent
		{
			get;
		}
		[DispId(5)]
		int Count
		{
			get;
		}
		/// <summary>
		/// Item returns a Task, so indexing a Tasks collection yields objects exposed through the
		/// Task interface above.
		/// </summary>
		[DispId(0)]
		Task Item(
			object Index);
		[DispId(100)]
		void Add(
			Task Object);
		[DispId(0x65)]
		void Remove(
			object Index);
		[DispId(0x66)]
		void Insert(
			object Position,
			Task Object);
		/// <summary>
		/// Tasks.New uses DispId 0x68 and takes a BSTR identifier, while Steps.New and
		/// Transformations.New use 0x67.
		/// </summary>
		[DispId(0x68)]
		Task New(
			[MarshalAs(UnmanagedType.BStr)] string bstrID);
	}

    /// <summary>
    /// Package transformation.
    /// </summary>
	[ComImport,
	 Guid("10020D06-EB1C-11CF-AE6E-00AA004A34D5"),
	 TypeLibType((short)0x10c0),
	 InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface Transformation 
	{
		
		[DispId(7)]
		Properties Properties
		{
			get;
		}
		
		/// <summary>
		/// SourceColumns and DestinationColumns have only getters, so callers change the column
		/// sets through the returned Columns objects rather than by assigning new ones.
		/// </summary>
		[DispId(14)]
		Columns SourceColumns
		{
			 get;
		}
		
		[DispId(15)]
		Columns DestinationColumns
		{
			get;
		}
		
		[DispId(9)]
		string Name
		{
			[return: MarshalAs(UnmanagedType.BStr)]
            get;
			[param: MarshalAs(UnmanagedType.BStr)]
            set;
		}
		
		[DispId(2)]
		IDTSStdObject Parent
		{
			get;
		}
		
		[DispId(16)]
		DTSForceMode ForceSourceBlobsBuffered
		{
			get;
			set;
		}
		
		[DispId(13)]
		int TransformFlags
		{
			get;
			set;
		}
		
		/// <summary>
		/// TransformServer is returned as IDispatch, so callers reach it late-bound. Its id string
		/// is exposed separately as TransformServerID.
		/// </summary>
		[DispId(10)]
		object TransformServer
		{
			[return: MarshalAs(UnmanagedType.IDispatch)]
            get;
		}
		
		/// <summary>
		/// TransformServerParameter is object, so it travels as a VARIANT and can hold whatever
		/// type the server accepts.
		/// </summary>
		[DispId(12)]
		object TransformServerParameter
		{
			get;
			set;
		}
		
		[DispId(11)]
		Properties TransformServerProperties
		{
			get;
		}

		
		[DispId(17)]
		bool ForceBlobsInMemory
		{
            [return: MarshalAs(UnmanagedType.VariantBool)]
			get;
			[param: MarshalAs(UnmanagedType.VariantBool)]
            set;
		}
		
		/// <summary>
		/// InMemoryBlobSize is a plain int paired with ForceBlobsInMemory. The declaration sets no
		/// range on it.
		/// </summary>
		[DispId(18)]
		int InMemoryBlobSize
		{
			get;
			set;
		}
		
		[DispId(19)]
		string TransformServerID
		{
			[return: MarshalAs(UnmanagedType.BStr)]
            get;
		}
	}


    /// <summary>
    /// Package transformation.
    /// </summary>
	[ComImport,
	 Guid("10020D07-EB1C-11CF-AE6E-00AA004A34D5"),
	 TypeLibType((short)0x10c0),
	 InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface Transformation2 
	{
		
		/// <summary>
		/// Transformation2 does not inherit Transformation but redeclares all its members with the
		/// same DispIds and adds TransformPhases. Code that needs the extra member casts the object
		/// to Transformation2, which makes the runtime QueryInterface for this interface's GUID.
		/// </summary>
		[DispId(7)]
		Properties Properties
		{
			get;
		}
		
		[DispId(14)]
		Columns SourceColumns
		{
			 get;
		}
		
		[DispId(15)]
		Columns DestinationColumns
		{
			get;
		}
		
		[DispId(9)]
		string Name
		{
			[return: MarshalAs(UnmanagedType.BStr)]
            get;
			[param: MarshalAs(UnmanagedType.BStr)]
            set;
		}
		
		[DispId(2)]
		IDTSStdObject Parent
		{
			get;
		}
		
		[DispId(16)]
		DTSForceMode ForceSourceBlobsBuffered
		{
			get;
			set;
		}
		
		[DispId(13)]
		int TransformFlags
		{
			get;
			set;
		}
		
		[DispId(10)]
		object TransformServer
		{
			[return: MarshalAs(UnmanagedType.IDispatch)]
            get;
		}
		
		[DispId(12)]
		object TransformServerParameter
		{
			get;
			set;
		}
		
		[DispId(11)]
		Properties TransformServerProperties
		{
			get;
		}

		
		[DispId(17)]
		bool ForceBlobsInMemory
		{
			[return: MarshalAs(UnmanagedType.VariantBool)]
            get;
			[param: MarshalAs(UnmanagedType.VariantBool)]
            set;
		}
		
		[DispId(18)]
		int InMemoryBlobSize
		{
			get;
			set;
		}
		
		[DispId(19)]
		string TransformServerID
		{
			[return: MarshalAs(UnmanagedType.BStr)]
            get;
		}
		/// <summary>
		/// TransformPhases exists only on Transformation2, at DispId 20, which is the next id after
		/// TransformServerID at 19.
		/// </summary>
		[DispId(20)]
		int TransformPhases
		{
			get;
			set;
		}
	}
	/// <summary>
	/// Package transformations.
	/// </summary>
	[ComImport,
	 Guid("10020D05-EB1C-11CF-AE6E-00AA004A34D5"),
	 TypeLibType((short) 0x10c0),
	 DefaultMember("Item"),
	 InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface Transformations : IEnumerable
	{
		[DispId(-4)]
		object _NewEnum
		{
			[return: MarshalAs(UnmanagedType.IUnknown)]
            get;
		}
		[DispId(2)]
		IDTSStdObject Parent
		{
			get;
		}
		[DispId(5)]
		int Count
		{
			get;
		}
		/// <summary>
		/// Item returns Transformation, so TransformPhases is only reachable after casting the
		/// result to Transformation2.
		/// </summary>
		[DispId(0)]
		Transformation Item(
			object Index);
		[DispId(100)]
		void Add(
			 Transformation Object);
		[DispId(0x65)]
		void Remove(
			object Index);
		[DispId(0x66)]
		void Insert(
			object Position,
			Transformation Object);
		/// <summary>
		/// Here New takes a BSTR identifier while keeping DispId 0x67, the same id Steps.New uses
		/// with no argument.
		/// </summary>
		[DispId(0x67)]
		Transformation New(
			[MarshalAs(UnmanagedType.BStr)] string bstrID);
	}
}
