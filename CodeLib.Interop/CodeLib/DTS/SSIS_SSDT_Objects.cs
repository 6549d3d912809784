/*
 * Declares managed COM interop definitions for a data pump task, its OLE DB and general property
 * collections, package event callbacks and a package step, so .NET code can drive these COM
 * objects. Each ComImport interface here is dispatch-only, so every member call goes through
 * IDispatch by its DispId rather than by its position in the interface. The two collection
 * interfaces expose Item as the default member, plus Count, an enumerator and a Parent.
 * PackageEvents is the event interface itself. PackageEvents_Event and the five delegates let
 * managed code subscribe to it as ordinary .NET events.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections;
using System.Reflection;

namespace CodeLib.DTS
{
	#region MyRegion
	// 
	// 01 DataPumpTask2
	// 02 OleDBProperties
	// 03 OleDBProperty
	// 04 PackageEvents
	// 05 PackageEvents_Event
	// 06 PackageEvents_OnErrorEventHandler
	// 07 PackageEvents_OnFinishEventHandler
	// 08 PackageEvents_OnProgressEventHandler
	// 09 PackageEvents_OnQueryCancelEventHandler
	// 10 PackageEvents_OnStartEventHandler
	// 11 Properties
	// 12 Property 
	// 13 Step
	//

	[ComImport, Guid("1002090A-EB1C-11CF-AE6E-00AA004A34D5"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType((short) 0x10c0)]
	public interface DataPumpTask2
	{
		/// <summary>
		/// The package, events and log arguments are passed as IDispatch references. pTaskResult is
		/// In/Out, so whatever the COM side writes into it is copied back into the caller's
		/// variable when the call returns.
		/// </summary>
		[DispId(100)]
		void Execute([MarshalAs(UnmanagedType.IDispatch)] object pPackage, [MarshalAs(UnmanagedType.IDispatch)] object pPackageEvents, [MarshalAs(UnmanagedType.IDispatch)] object pPackageLog, [In, Out] ref DTSTaskExecResult pTaskResult);

		/// <summary>
		/// The VariantBool return marshaling converts the COM VARIANT_BOOL value (-1 for true, 0
		/// for false) into a .NET bool. The same attribute is repeated on every bool getter in
		/// these interfaces.
		/// </summary>
		bool AllowIdentityInserts {
			[DispId(35)]
			[return: MarshalAs(UnmanagedType.VariantBool)]
			 get;
			[DispId(35)]
			 set;
		}

		int DataPumpOptions {
			[DispId(44)]
			 get;
			[DispId(44)]
			 set;
		}

		string Description {
			[DispId(10)]
			[return: MarshalAs(UnmanagedType.BStr)]
			 get;
			[DispId(10)]
			 set;
		}

		/// <summary>
		/// Only a getter is declared, so managed code cannot assign a different column collection
		/// through this interface. The same holds for the other collection-valued properties below.
		/// </summary>
		Columns DestinationColumnDefinitions {
			[DispId(31)]
			 get;
		}

		OleDBProperties DestinationCommandProperties {
			[DispId(27)]
			 get;
		}

		int DestinationConnectionID {
			[DispId(19)]
			 get;
			[DispId(19)]
			 set;
		}

		string DestinationObjectName {
			[DispId(20)]
			[return: MarshalAs(UnmanagedType.BStr)]
			 get;
			[DispId(20)]
			 set;
		}

		string DestinationSQLStatement {
			[DispId(21)]
			[return: MarshalAs(UnmanagedType.BStr)]
			 get;
			[DispId(21)]
			 set;
		}

		string ExceptionFileColumnDelimiter {
			[DispId(32)]
			[return: MarshalAs(UnmanagedType.BStr)]
			 get;
			[DispId(32)]
			 set;
		}

		string ExceptionFileName {
			[DispId(24)]
			[return: MarshalAs(UnmanagedType.BStr)]
			 get;
			[DispId(24)]
			 set;
		}

		DTSExceptionFileOptions ExceptionFileOptions {
			[DispId(41)]
			 get;
			[DispId(41)]
			 set;
		}
		 
		string ExceptionFileRowDelimiter {
			[DispId(33)]
			[return: MarshalAs(UnmanagedType.BStr)]
			 get;
			[DispId(33)]
			 set;
		}

		string ExceptionFileTextQualifier {
			[DispId(42)]
			[return: MarshalAs(UnmanagedType.BStr)]
			 get;
			[DispId(42)]
			 set;
		}

		DTSFastLoadOptions FastLoadOptions {
			[DispId(38)]
			 get;
			[DispId(38)]
			 set;
		}

		int FetchBufferSize {
			[DispId(25)]
			 get;
			[DispId(25)]
			 set;
		}

		/// <summary>
		/// FirstRow and LastRow are typed object, so interop passes them as VARIANTs. Whatever
		/// value type is stored is left to the COM server to accept or reject.
		/// </summary>
		object FirstRow {
			[DispId(36)]
			 get;
			[DispId(36)]
			 set;
		}

		string InputGlobalVariableNames {
			[DispId(43)]
			[return: MarshalAs(UnmanagedType.BStr)]
			 get;
			[DispId(43)]
			 set;
		}

		int InsertCommitSize {
			[DispId(30)]
			 get;
			[DispId(30)]
			 set;
		}

		object LastRow {
			[DispId(37)]
			 get;
			[DispId(37)]
			 set;
		}

		int MaximumErrorCount {
			[DispId(23)]
			 get;
			[DispId(23)]
			 set;
		}

		string Name {
			[DispId(9)]
			[return: MarshalAs(UnmanagedType.BStr)]
			 get;
			[DispId(9)]
			 set;
		}

		int ProgressRowCount {
			[DispId(22)]
			 get;
			[DispId(22)]
			 set;
		}

		Properties Properties {
			[DispId(7)]
			 get;
		}

		/// <summary>
		/// RowsComplete and RowsInError are read-only and VARIANT-typed, so callers must convert
		/// the returned object to a numeric type themselves.
		/// </summary>
		object RowsComplete {
			[DispId(39)]
			 get;
		}

		object RowsInError {
			[DispId(40)]
			 get;
		}

		OleDBProperties SourceCommandProperties {
			[DispId(26)]
			 get;
		}

		int SourceConnectionID {
			[DispId(16)]
			 get;
			[DispId(16)]
			 set;
		}

		string SourceObjectName {
			[DispId(17)]
			[return: MarshalAs(UnmanagedType.BStr)]
			 get;
			[DispId(17)]
			 set;
		}

		string SourceSQLStatement {
			[DispId(18)]
			[return: MarshalAs(UnmanagedType.BStr)]
			 get;
			[DispId(18)]
			 set;
		}

		Transformations Transformations {
			[DispId(28)]
			 get;
		}

		bool UseFastLoad {
			[DispId(29)]
			[return: MarshalAs(UnmanagedType.VariantBool)]
			 get;
			[DispId(29)]
			 set;
		}
	}

	/// <summary>
	/// Item has DispId 0 and DefaultMember("Item"), which makes it the collection's default member.
	/// _NewEnum carries the dispatch ID used for a collection's enumerator, and that enumerator is
	/// what backs IEnumerable, so foreach over this interface walks the COM collection.
	/// </summary>
	[ComImport, Guid("10020E05-EB1C-11CF-AE6E-00AA004A34D5"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType((short) 0x10c0), DefaultMember("Item")]
	public interface OleDBProperties : IEnumerable
	{
		/// <summary>
		/// Index is declared as object, so it travels as a VARIANT. The kinds of key accepted are
		/// decided by the COM collection, not by this declaration.
		/// </summary>
		[DispId(0)]
		OleDBProperty Item(object Index);

		object _NewEnum {
			[DispId(-4)]
			[return: MarshalAs(UnmanagedType.IUnknown)]
			 get;
		}
		 
		int Count {
			[DispId(5)]
			 get;
		}

		IDTSStdObject Parent {
			[DispId(2)]
			 get;
		}
	}

	/// <summary>
	/// Value carries DispId 0 and is named by DefaultMember, so it is the object's default member.
	/// Name, PropertyID and PropertySet only have getters, which leaves Value as the one property
	/// callers can change.
	/// </summary>
	[ComImport, Guid("10020E06-EB1C-11CF-AE6E-00AA004A34D5"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType((short) 0x10c0), DefaultMember("Value")]
	public interface OleDBProperty
	{
		string Name {
			[DispId(9)]
			[return: MarshalAs(UnmanagedType.BStr)]
			 get;
		}

		IDTSStdObject Parent {
			[DispId(2)]
			 get;
		}

		Properties Properties {
			[DispId(7)]
			 get;
		}

		int PropertyID {
			[DispId(11)]
			 get;
		}
		 
		string PropertySet {
			[DispId(10)]
			[return: MarshalAs(UnmanagedType.BStr)]
			 get;
		}

		object Value {
			[DispId(0)]
			 get;
			[DispId(0)]
			 set;
		}
	}

	/// <summary>
	/// Because dispatch is by ID, these DispIds must match the ones the COM object uses when it
	/// fires events. The hex IDs 0x65 to 0x68 are simply 101 to 104, continuing on from OnStart's
	/// 100.
	/// </summary>
	[ComImport, Guid("10020605-EB1C-11CF-AE6E-00AA004A34D5"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType((short) 0x1180)]
	public interface PackageEvents
	{
		[DispId(100)]
		void OnStart([MarshalAs(UnmanagedType.BStr)] string EventSource);

		[DispId(0x65)]
		void OnFinish([MarshalAs(UnmanagedType.BStr)] string EventSource);

		/// <summary>
		/// pbCancel is In/Out VariantBool, so a value set by the receiver is marshaled back to the
		/// object that raised OnError. OnQueryCancel uses the same pattern.
		/// </summary>
		[DispId(102)]
		void OnError([MarshalAs(UnmanagedType.BStr)] string EventSource, int ErrorCode, [MarshalAs(UnmanagedType.BStr)] string Source, [MarshalAs(UnmanagedType.BStr)] string Description, [MarshalAs(UnmanagedType.BStr)] string HelpFile, int HelpContext, [MarshalAs(UnmanagedType.BStr)] string IDofInterfaceWithError, [In, Out, MarshalAs(UnmanagedType.VariantBool)] ref bool pbCancel);

		/// <summary>
		/// The progress counts arrive as two separate int arguments next to PercentComplete, and no
		/// combining is done here.
		/// </summary>
		[DispId(0x67)]
		void OnProgress([MarshalAs(UnmanagedType.BStr)] string EventSource, [MarshalAs(UnmanagedType.BStr)] string ProgressDescription, int PercentComplete, int ProgressCountLow, int ProgressCountHigh);

		[DispId(0x68)]
		void OnQueryCancel([MarshalAs(UnmanagedType.BStr)] string EventSource, [In, Out, MarshalAs(UnmanagedType.VariantBool)] ref bool pbCancel);
	}

	/// <summary>
	/// ComEventInterface ties this managed interface to PackageEvents as its source interface and
	/// names PackageEvents_EventProvider as the type that implements adding and removing the
	/// handlers. ComVisible(false) keeps this interface out of what is exposed to COM.
	/// </summary>
	[ComVisible(false), ComEventInterface(typeof(PackageEvents), typeof(PackageEvents_EventProvider))]
	public interface PackageEvents_Event
	{
		event PackageEvents_OnStartEventHandler OnStart;
		event PackageEvents_OnFinishEventHandler OnFinish;
		event PackageEvents_OnErrorEventHandler OnError;
		event PackageEvents_OnProgressEventHandler OnProgress;
		event PackageEvents_OnQueryCancelEventHandler OnQueryCancel;
	}

	/// <summary>
	/// Each delegate repeats the parameter list and marshaling attributes of its PackageEvents
	/// method one for one. If a method's signature is changed without its delegate, the two no
	/// longer line up when events are routed to handlers.
	/// </summary>
	public delegate void PackageEvents_OnErrorEventHandler([MarshalAs(UnmanagedType.BStr)] string EventSource, int ErrorCode, [MarshalAs(UnmanagedType.BStr)] string Source, [MarshalAs(UnmanagedType.BStr)] string Description, [MarshalAs(UnmanagedType.BStr)] string HelpFile, int HelpContext, [MarshalAs(UnmanagedType.BStr)] string IDofInterfaceWithError, [In, Out, MarshalAs(UnmanagedType.VariantBool)] ref bool pbCancel);

	public delegate void PackageEvents_OnFinishEventHandler([MarshalAs(UnmanagedType.BStr)] string EventSource);

	public delegate void PackageEvents_OnProgressEventHandler([MarshalAs(UnmanagedType.BStr)] string EventSource, [MarshalAs(UnmanagedType.BStr)] string ProgressDescription, int PercentComplete, int ProgressCountLow, int ProgressCountHigh);
    
	public delegate void PackageEvents_OnQueryCancelEventHandler([MarshalAs(UnmanagedType.BStr)] string EventSource, [In, Out, MarshalAs(UnmanagedType.VariantBool)] ref bool pbCancel);

	public delegate void PackageEvents_OnStartEventHandler([MarshalAs(UnmanagedType.BStr)] string EventSource);

	/// <summary>
	/// This collection has the same shape as OleDBProperties: Item is the default member at DispId
	/// 0, with Count, the enumerator and Parent. Its items are Property rather than OleDBProperty.
	/// </summary>
	[ComImport, Guid("10020001-EB1C-11CF-AE6E-00AA004A34D5"), TypeLibType((short) 0x10c0), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), DefaultMember("Item")]
	public interface Properties : IEnumerable
	{
		[DispId(0)]
		Property Item(object Index);

		object _NewEnum {
			[DispId(-4)]
			[return: MarshalAs(UnmanagedType.IUnknown)]
			 get;
		}

		int Count {
			[DispId(5)]
			 get;
		}

		IDTSStdObject Parent {
			[DispId(2)]
			 get;
		}
	}

	/// <summary>
	/// Value is the default member and the only property with a setter here. Get, Set, Name, Type,
	/// Parent and Properties are all read-only.
	/// </summary>
	[ComImport, TypeLibType((short) 0x10c0), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("10020002-EB1C-11CF-AE6E-00AA004A34D5"), DefaultMember("Value")]
	public interface Property
	{
		bool Get {
			[DispId(13)]
			[return: MarshalAs(UnmanagedType.VariantBool)]
			 get;
		}

		string Name {
			[DispId(11)]
			[return: MarshalAs(UnmanagedType.BStr)]
			 get;
		}

		IDTSStdObject Parent {
			[DispId(2)]
			 get;
		}

		Properties Properties {
			[DispId(7)]
			 get;
		}

		bool Set {
			[DispId(14)]
			[return: MarshalAs(UnmanagedType.VariantBool)]
			 get;
		}

		int Type {
			[DispId(12)]
			 get;
		}

		object Value {
			[DispId(0)]
			 get;
			[DispId(0)]
			 set;
		}
	}

	/// <summary>
	/// Execute takes no arguments and returns nothing, so outcome details are read through
	/// ExecutionResult, ExecutionStatus and GetExecutionErrorInfo rather than from the call itself.
	/// </summary>
	[ComImport, Guid("10020305-EB1C-11CF-AE6E-00AA004A34D5"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType((short) 0x10c0)]
	public interface Step
	{
		[DispId(100)]
		void Execute();

		/// <summary>
		/// Every result comes back through an out parameter: the two codes as int, and the source,
		/// description, help file and interface identifier as strings marshaled from BSTRs.
		/// </summary>
		[DispId(0x65)]
		void GetExecutionErrorInfo(out int pErrorCode, [Out(), MarshalAs(UnmanagedType.BStr)] out string pbstrSource, [MarshalAs(UnmanagedType.BStr), Out()] out string pbstrDescription, [MarshalAs(UnmanagedType.BStr), Out()] out string pbstrHelpFile, out int pHelpContext, [MarshalAs(UnmanagedType.BStr), Out()] out string pbstrIDofInterfaceWithError);

		string ActiveXScript {
			[DispId(0x10)]
			[return: MarshalAs(UnmanagedType.BStr)]
			 get;
			[DispId(0x10)]
			 set;
		}

		bool AddGlobalVariables {
			[DispId(0x15)]
			[return: MarshalAs(UnmanagedType.VariantBool)]
			 get;
			[DispId(0x15)]
			 set;
		}

		bool CloseConnection {
			[DispId(0x13)]
			[return: MarshalAs(UnmanagedType.VariantBool)]
			 get;
			[DispId(0x13)]
			 set;
		}

		bool CommitSuccess {
			[DispId(14)]
			[return: MarshalAs(UnmanagedType.VariantBool)]
			 get;
			[DispId(14)]
			 set;
		}

		string Description {
			[DispId(0x18)]
			[return: MarshalAs(UnmanagedType.BStr)]
			 get;
			[DispId(0x18)]
			 set;
		}

		bool DisableStep {
			[DispId(0x1d)]
			[return: MarshalAs(UnmanagedType.VariantBool)]
			 get;
			[DispId(0x1d)]
			 set;
		}

		bool ExecuteInMainThread {
			[DispId(0x16)]
			[return: MarshalAs(UnmanagedType.VariantBool)]
			 get;
			[DispId(0x16)]
			 set;
		}

		/// <summary>
		/// ExecutionResult only has a getter, while ExecutionStatus below also has a setter, so
		/// only the status can be assigned through this interface.
		/// </summary>
		DTSStepExecResult ExecutionResult {
			[DispId(12)]
			 get;
		}

		DTSStepExecStatus ExecutionStatus {
			[DispId(11)]
			 get;
			[DispId(11)]
			 set;
		}

		/// <summary>
		/// ExecutionTime is returned as a double. StartTime and FinishTime are DateTime values,
		/// which interop converts from COM DATE variants.
		/// </summary>
		double ExecutionTime {
			[DispId(0x1c)]
			 get;
		}

		DateTime FinishTime {
			[DispId(0x1b)]
			 get;
		}

		string FunctionName {
			[DispId(20)]
			[return: MarshalAs(UnmanagedType.BStr)]
			 get;
			[DispId(20)]
			 set;
		}

		bool IsPackageDSORowset {
			[DispId(0x17)]
			[return: MarshalAs(UnmanagedType.VariantBool)]
			 get;
			[DispId(0x17)]
			 set;
		}

		bool JoinTransactionIfPresent {
			[DispId(0x19)]
			[return: MarshalAs(UnmanagedType.VariantBool)]
			 get;
			[DispId(0x19)]
			 set;
		}

		string Name {
			[DispId(9)]
			[return: MarshalAs(UnmanagedType.BStr)]
			 get;
			[DispId(9)]
			 set;
		}

		IDTSStdObject Parent {
			[DispId(2)]
			 get;
		}

		Properties Properties {
			[DispId(7)]
			 get;
		}

		/// <summary>
		/// The priority is a DTSStepRelativePriority enum value. It travels as its underlying
		/// integer across the dispatch call, so the managed enum's values must match the COM ones.
		/// </summary>
		DTSStepRelativePriority RelativePriority {
			[DispId(0x12)]
			 get;
			[DispId(0x12)]
			 set;
		}

		bool RollbackFailure {
			[DispId(15)]
			[return: MarshalAs(UnmanagedType.VariantBool)]
			 get;
			[DispId(15)]
			 set;
		}

		string ScriptLanguage {
			[DispId(0x11)]
			[return: MarshalAs(UnmanagedType.BStr)]
			 get;
			[DispId(0x11)]
			 set;
		}

		DateTime StartTime {
			[DispId(0x1a)]
			 get;
		}

		/// <summary>
		/// TaskName has a setter like Name. It has its own DispId, so setting one does not go
		/// through the other's dispatch member.
		/// </summary>
		string TaskName {
			[DispId(13)]
			[return: MarshalAs(UnmanagedType.BStr)]
			 get;
			[DispId(13)]
			 set;
		}
	}
    #endregion
}
