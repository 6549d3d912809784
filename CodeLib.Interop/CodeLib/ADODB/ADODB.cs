/*
 * Declares managed views of the ADO COM type library so .NET code can drive connections, commands,
 * parameters and collections and receive recordset notifications. The ComImport interfaces carry
 * no implementation: a COM object from the library is cast to one, the runtime queries it for the
 * interface GUID, and calls go through IDispatch by DispId or, for the vtable event interface, by
 * slot order. Recordset notifications leave the COM source interface RecordsetEvents and reach
 * handlers of the matching delegate types through the provider type named on
 * RecordsetEvents_Event. Each handler can write back a status, and EndOfRecordset can also write
 * back a flag. The enumerations supply the integer codes these members take and return, so every
 * value must stay equal to the library's.
 */
namespace CodeLib.ADODB
{
	using System;
	using System.Collections;
	using System.Reflection;
	using System.Runtime.InteropServices;

    #region COM Event Interface
    /// <summary>
    /// Source dispinterface for recordset notifications. Because it is IDispatch-based, the sink is
    /// reached through Invoke by DispId, so each DispId must equal the library's while member order
    /// does not matter. The [In, Out] ref status on every method sends a value set by the handler
    /// back to the recordset that raised the event.
    /// </summary>
    [ComImport, Guid("00000266-0000-0010-8000-00AA006D2EA4"), TypeLibType((short) 0x1000), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface RecordsetEvents
    {
        /// <summary>
        /// cFields gives how many fields the Fields argument holds. That argument arrives untyped
        /// as object, marshaled as a VARIANT, so the handler must inspect it before use.
        /// </summary>
        [DispId(9)]
        void WillChangeField(int cFields, object Fields, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
        [DispId(10)]
        void FieldChangeComplete(int cFields, object Fields, Error pError, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
        [DispId(11)]
        void WillChangeRecord(EventReasonEnum adReason, int cRecords, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
        [DispId(12)]
        void RecordChangeComplete(EventReasonEnum adReason, int cRecords, Error pError, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
        [DispId(13)]
        void WillChangeRecordset(EventReasonEnum adReason, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
        [DispId(14)]
        void RecordsetChangeComplete(EventReasonEnum adReason, Error pError, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
        [DispId(15)]
        void WillMove(EventReasonEnum adReason, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
        [DispId(0x10)]
        void MoveComplete(EventReasonEnum adReason, Error pError, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
        /// <summary>
        /// fMoreData is marshaled as VARIANT_BOOL, the 16-bit COM boolean, instead of the default
        /// 4-byte Win32 BOOL. Dropping the MarshalAs would misread the flag and write back the
        /// wrong width. Being by ref, a value the handler assigns returns to the caller.
        /// </summary>
        [DispId(0x11)]
        void EndOfRecordset([In, Out, MarshalAs(UnmanagedType.VariantBool)] ref bool fMoreData, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
        /// <summary>
        /// Progress and MaxProgress arrive as two plain ints. A handler computing a ratio such as
        /// 25 of 100 = 0.25 must guard against MaxProgress being zero.
        /// </summary>
        [DispId(0x12)]
        void FetchProgress(int Progress, int MaxProgress, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
        [DispId(0x13)]
        void FetchComplete(Error pError, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
    }

    /// <summary>
    /// Same notifications as RecordsetEvents, but bound through an IUnknown vtable under its own
    /// GUID and with no DispIds. Each call lands on a slot chosen by declaration order, so
    /// inserting, removing or reordering a method shifts every later slot and routes calls to the
    /// wrong method.
    /// </summary>
    [ComImport, Guid("00000403-0000-0010-8000-00AA006D2EA4"), TypeLibType((short) 16), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface RecordsetEventsVt
    {
        /// <summary>
        /// First slot after the three IUnknown methods. The parameter list must match the COM
        /// method exactly, since nothing here is resolved by name or id.
        /// </summary>
        void WillChangeField(int cFields, object Fields, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
        void FieldChangeComplete(int cFields, object Fields, Error pError, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
        void WillChangeRecord(EventReasonEnum adReason, int cRecords, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
        void RecordChangeComplete(EventReasonEnum adReason, int cRecords, Error pError, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
        void WillChangeRecordset(EventReasonEnum adReason, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
        void RecordsetChangeComplete(EventReasonEnum adReason, Error pError, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
        void WillMove(EventReasonEnum adReason, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
        void MoveComplete(EventReasonEnum adReason, Error pError, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
        /// <summary>
        /// Same VARIANT_BOOL rule as in RecordsetEvents. The width and the -1 true value must match
        /// on both sides of the vtable call.
        /// </summary>
        void EndOfRecordset([In, Out, MarshalAs(UnmanagedType.VariantBool)] ref bool fMoreData, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
        void FetchProgress(int Progress, int MaxProgress, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
        void FetchComplete(Error pError, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
    }


    #endregion

    #region Members of RecordsetEvents

    /// <summary>
    ///The delegate to use for handlers that receive the event EndOfRecordset.
    /// </summary>
    public delegate void RecordsetEvents_EndOfRecordsetEventHandler([In, Out, MarshalAs(UnmanagedType.VariantBool)] ref bool fMoreData, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
    
    /// <summary>
    ///The delegate to use for handlers that receive the event FetchComplete.
    /// </summary>
    public delegate void RecordsetEvents_FetchCompleteEventHandler(Error pError, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
    
    /// <summary>
    ///The delegate to use for handlers that receive the event FetchProgress.
    /// </summary>
    public delegate void RecordsetEvents_FetchProgressEventHandler(int Progress, int MaxProgress, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
    
    /// <summary>
    ///The delegate to use for handlers that receive the event FieldChangeComplete.
    /// </summary>
    public delegate void RecordsetEvents_FieldChangeCompleteEventHandler(int cFields, object Fields, Error pError, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
    
    /// <summary>
    ///The delegate to use for handlers that receive the event MoveComplete.
    /// </summary>
    public delegate void RecordsetEvents_MoveCompleteEventHandler(EventReasonEnum adReason, Error pError, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
    
    /// <summary>
    ///The delegate to use for handlers that receive the event RecordChangeComplete.
    /// </summary>
    public delegate void RecordsetEvents_RecordChangeCompleteEventHandler(EventReasonEnum adReason, int cRecords, Error pError, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
    
    /// <summary>
    ///The delegate to use for handlers that receive the event RecordsetChangeComplete.
    /// </summary>
    public delegate void RecordsetEvents_RecordsetChangeCompleteEventHandler(EventReasonEnum adReason, Error pError, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
    
    /// <summary>
    ///The delegate to use for handlers that receive the event WillChangeField.
    /// </summary>
    public delegate void RecordsetEvents_WillChangeFieldEventHandler(int cFields, object Fields, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
    
    /// <summary>
    ///The delegate to use for handlers that receive the event WillChangeRecord.
    /// </summary>
    public delegate void RecordsetEvents_WillChangeRecordEventHandler(EventReasonEnum adReason, int cRecords, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
    
    /// <summary>
    ///The delegate to use for handlers that receive the event WillChangeRecordset.
    /// </summary>
    public delegate void RecordsetEvents_WillChangeRecordsetEventHandler(EventReasonEnum adReason, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
    
    /// <summary>
    ///The delegate to use for handlers that receive the event WillMove.
    /// </summary>
    public delegate void RecordsetEvents_WillMoveEventHandler(EventReasonEnum adReason, [In, Out] ref EventStatusEnum adStatus, _Recordset pRecordset);
    
    /// <summary>
    /// Public interface for shadowing events on COM object _Recordset.
    /// For each COM event generated, a corresponding event can be
    /// handled in a form's code edit window, e.g.
    /// 
    /// void _Recordset_WillChangeField(int cFields, object Fields, ref EventStatusEnum adStatus, _Recordset pRecordset)
    /// {
    ///		// whatever you need to do on this event goes here
    /// }
    /// </summary>

    [ComVisible(false), ComEventInterface(typeof(RecordsetEvents), typeof(RecordsetEvents_EventProvider))]
    public interface RecordsetEvents_Event
    {
        #region  Event Declarations 

        /// <summary>
        /// Event WillChangeField: WillChangeField(int, object, ref EventStatusEnum, _Recordset)
        /// </summary>

        event RecordsetEvents_WillChangeFieldEventHandler WillChangeField;

        /// <summary>
        /// Event FieldChangeComplete: FieldChangeComplete(int, object, Error, ref EventStatusEnum, _Recordset)
        /// </summary>

        event RecordsetEvents_FieldChangeCompleteEventHandler FieldChangeComplete;

        /// <summary>
        /// Event WillChangeRecord: WillChangeRecord(EventReasonEnum, int, ref EventStatusEnum, _Recordset)
        /// </summary>

        event RecordsetEvents_WillChangeRecordEventHandler WillChangeRecord;

        /// <summary>
        /// Event RecordChangeComplete: RecordChangeComplete(EventReasonEnum, int, Error, ref EventStatusEnum, _Recordset)
        /// </summary>

        event RecordsetEvents_RecordChangeCompleteEventHandler RecordChangeComplete;

        /// <summary>
        /// Event WillChangeRecordset: WillChangeRecordset(EventReasonEnum, ref EventStatusEnum, _Recordset)
        /// </summary>

        event RecordsetEvents_WillChangeRecordsetEventHandler WillChangeRecordset;

        /// <summary>
        /// Event RecordsetChangeComplete: RecordsetChangeComplete(EventReasonEnum, Error, ref EventStatusEnum, _Recordset)
        /// </summary>

        event RecordsetEvents_RecordsetChangeCompleteEventHandler RecordsetChangeComplete;

        /// <summary>
        /// Event WillMove: WillMove(EventReasonEnum, ref EventStatusEnum, _Recordset)
        /// </summary>

        event RecordsetEvents_WillMoveEventHandler WillMove;

        /// <summary>
        /// Event MoveComplete: MoveComplete(EventReasonEnum, Error, ref EventStatusEnum, _Recordset)
        /// </summary>

        event RecordsetEvents_MoveCompleteEventHandler MoveComplete;

        /// <summary>
        /// Event EndOfRecordset: EndOfRecordset(ref bool, ref EventStatusEnum, _Recordset)
        /// </summary>

        event RecordsetEvents_EndOfRecordsetEventHandler EndOfRecordset;

        /// <summary>
        /// Event FetchProgress: FetchProgress(int, int, ref EventStatusEnum, _Recordset)
        /// </summary>

        event RecordsetEvents_FetchProgressEventHandler FetchProgress;

        /// <summary>
        /// Event FetchComplete: FetchComplete(Error, ref EventStatusEnum, _Recordset)
        /// </summary>

        event RecordsetEvents_FetchCompleteEventHandler FetchComplete;

        #endregion
    }

    #endregion
	
	#region Enumerations

	#region XactAttributeEnum
	/// <summary>
	/// Every member is a single distinct bit, as the hex comments show, so members can be combined
	/// with the | operator. Without [Flags], ToString on a combination prints the number rather
	/// than names. For example, 131072 | 262144 = 393216 prints "393216".
	/// </summary>
	[Guid("00000524-0000-0010-8000-00AA006D2EA4"),TypeLibType((short) 0)]
	public enum XactAttributeEnum
	{
		adXactCommitRetaining = 131072, // 0x00020000
		adXactAbortRetaining = 262144, // 0x00040000
		adXactAsyncPhaseOne = 524288, // 0x00080000
		adXactSyncPhaseOne = 1048576, // 0x00100000
	}
	#endregion

	#region ResyncEnum
	/// <summary>
	/// Codes passed as raw integers to the library. Any other value is not a named member here.
	/// </summary>
	[Guid("00000544-0000-0010-8000-00AA006D2EA4"),TypeLibType((short) 0)]
	public enum ResyncEnum
	{
		adResyncUnderlyingValues = 1,
		adResyncAllValues = 2,
	}
	#endregion

	#region SaveOptionsEnum
	/// <summary>
	/// Two mutually exclusive codes. Callers pass exactly one, since 1 | 2 = 3 has no name.
	/// </summary>
	[Guid("0000057C-0000-0010-8000-00AA006D2EA4"),TypeLibType((short) 0)]
	public enum SaveOptionsEnum
	{
		adSaveCreateNotExist = 1,
		adSaveCreateOverWrite = 2,
	}
	#endregion

	#region SchemaEnum
	/// <summary>
	/// Values supplied as the Schema argument of _Connection.OpenSchema. They run from 0 to 43,
	/// with -1 standing apart from the sequence.
	/// </summary>
	[Guid("00000533-0000-0010-8000-00AA006D2EA4"),TypeLibType((short) 0)]
	public enum SchemaEnum
	{
		adSchemaProviderSpecific = -1,
		adSchemaAsserts = 0,
		adSchemaCatalogs = 1,
		adSchemaCharacterSets = 2,
		adSchemaCollations = 3,
		adSchemaColumns = 4,
		adSchemaCheckConstraints = 5,
		adSchemaConstraintColumnUsage = 6,
		adSchemaConstraintTableUsage = 7,
		adSchemaKeyColumnUsage = 8,
		/// <summary>
		/// Two names share the value 9, so they compare equal. Enum.ToString(9) may return either
		/// name, so code should compare by value rather than by the string.
		/// </summary>
		adSchemaReferentialContraints = 9,
		adSchemaReferentialConstraints = 9,
		adSchemaTableConstraints = 10,
		adSchemaColumnsDomainUsage = 11,
		adSchemaIndexes = 12,
		adSchemaColumnPrivileges = 13,
		adSchemaTablePrivileges = 14,
		adSchemaUsagePrivileges = 15,
		adSchemaProcedures = 16,
		adSchemaSchemata = 17,
		adSchemaSQLLanguages = 18,
		adSchemaStatistics = 19,
		adSchemaTables = 20,
		adSchemaTranslations = 21,
		adSchemaProviderTypes = 22,
		adSchemaViews = 23,
		adSchemaViewColumnUsage = 24,
		adSchemaViewTableUsage = 25,
		adSchemaProcedureParameters = 26,
		adSchemaForeignKeys = 27,
		adSchemaPrimaryKeys = 28,
		adSchemaProcedureColumns = 29,
		adSchemaDBInfoKeywords = 30,
		adSchemaDBInfoLiterals = 31,
		adSchemaCubes = 32,
		adSchemaDimensions = 33,
		adSchemaHierarchies = 34,
		adSchemaLevels = 35,
		adSchemaMeasures = 36,
		adSchemaProperties = 37,
		adSchemaMembers = 38,
		adSchemaTrustees = 39,
		adSchemaFunctions = 40,
		adSchemaActions = 41,
		adSchemaCommands = 42,
		adSchemaSets = 43,
	}
	#endregion

	#region SearchDirectionEnum
	/// <summary>
	/// The sign carries the direction: 1 moves forward and -1 moves backward.
	/// </summary>
	[Guid("00000547-0000-0010-8000-00AA006D2EA4"),TypeLibType((short) 0)]
	public enum SearchDirectionEnum
	{
		adSearchForward = 1,
		adSearchBackward = -1,
	}
	#endregion

	#region SeekEnum
	/// <summary>
	/// Each member is a distinct power of two from 1 to 32.
	/// </summary>
	[Guid("00000552-0000-0010-8000-00AA006D2EA4"),TypeLibType((short) 0)]
	public enum SeekEnum
	{
		adSeekFirstEQ = 1,
		adSeekLastEQ = 2,
		adSeekAfterEQ = 4,
		adSeekAfter = 8,
		adSeekBeforeEQ = 16,
		adSeekBefore = 32,
	}
	#endregion

	#region StreamOpenOptionsEnum
	/// <summary>
	/// Includes the negative value -1 alongside positive codes. Code that validates these values
	/// must not assume they are non-negative.
	/// </summary>
	[Guid("0000057A-0000-0010-8000-00AA006D2EA4"),TypeLibType((short) 0)]
	public enum StreamOpenOptionsEnum
	{
		adOpenStreamUnspecified = -1,
		adOpenStreamAsync = 1,
		adOpenStreamFromRecord = 4,
	}
	#endregion

	#region SearchDirection
	/// <summary>
	/// Repeats the values and GUID of SearchDirectionEnum as a separate managed type. Values move
	/// between the two only by a cast: (SearchDirectionEnum)SearchDirection.adSearchBackward gives
	/// -1, which is SearchDirectionEnum.adSearchBackward.
	/// </summary>
	[TypeLibType((short) 0),Guid("00000547-0000-0010-8000-00AA006D2EA4")]
	public enum SearchDirection
	{
		adSearchForward = 1,
		adSearchBackward = -1,
	}
	#endregion

	#region StreamWriteEnum
	/// <summary>
	/// The ad and st names are aliases for 0 and 1. ToString may report either spelling for the
	/// same value.
	/// </summary>
	[Guid("0000057B-0000-0010-8000-00AA006D2EA4"),TypeLibType((short) 0)]
	public enum StreamWriteEnum
	{
		adWriteChar = 0,
		adWriteLine = 1,
		stWriteChar = 0,
		stWriteLine = 1,
	}
	#endregion

	#region StringFormatEnum
	[Guid("00000549-0000-0010-8000-00AA006D2EA4"),TypeLibType((short) 0)]
	public enum StringFormatEnum
	{
		/// <summary>
		/// Single-member enumeration whose value, 2, is passed through unchanged.
		/// </summary>
		adClipString = 2,
	}
	#endregion

	#region StreamTypeEnum
	[Guid("00000576-0000-0010-8000-00AA006D2EA4"),TypeLibType((short) 0)]
	public enum StreamTypeEnum
	{
		adTypeBinary = 1,
		adTypeText = 2,
	}
	#endregion

	#region StreamReadEnum
	/// <summary>
	/// Unlike the enumerations above, this one carries no Guid attribute. Both of its members are
	/// negative.
	/// </summary>
	[TypeLibType((short) 0)]
	public enum StreamReadEnum
	{
		adReadAll = -1,
		adReadLine = -2,
	}
	#endregion

	#region _ADO
    /// <summary>
    /// FNonExtensible means the object's IDispatch exposes only the declared members. FDual means
    /// the interface is also callable through a vtable.
    /// </summary>
    [ComImport, Guid("00000534-0000-0010-8000-00AA006D2EA4"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface _ADO
	{
		/// <summary>
		/// DispId 500 is also used for Properties on _Command, _Connection and _Parameter. A
		/// late-bound call with that id therefore reaches the same property on each of them.
		/// </summary>
		Properties Properties { [DispId(500)] get; }
	}
	#endregion

	#region _Collection
    /// <summary>
    /// Deriving from IEnumerable on an imported interface lets the runtime implement GetEnumerator
    /// by invoking the member at DispId -4, the standard new-enum id. It wraps the returned
    /// enumerator, which is why foreach works directly on the COM object.
    /// </summary>
    [Guid("00000512-0000-0010-8000-00AA006D2EA4"), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface _Collection : IEnumerable
	{
        /// <summary>
        /// Returns the raw enumerator as an IUnknown object. Callers normally use foreach rather
        /// than calling this directly.
        /// </summary>
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.IUnknown)]
        object _NewEnum();

        int Count { [DispId(1)] get; }
        /// <summary>
        /// Refresh takes no arguments and returns nothing. Its effect is whatever the COM object
        /// does at DispId 2.
        /// </summary>
        [DispId(2)]
		void Refresh();
	}
	#endregion

	#region _Command
    /// <summary>
    /// DefaultMember("Parameters") agrees with Parameters being at DispId 0, the COM default-member
    /// id. Late-bound callers that index a command object therefore reach its Parameters.
    /// </summary>
    [Guid("B08400BD-F9D1-4D02-B856-71D5DBA123E9"), ComImport, DefaultMember("Parameters"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface _Command
	{
        /// <summary>
        /// RecordsAffected comes back through an out object. Parameters is passed by ref and can be
        /// changed by the callee. Options is a raw int, so combining codes is left to the caller.
        /// </summary>
        [DispId(5)]
        _Recordset Execute(out object RecordsAffected, [In] ref object Parameters, int Options);
        /// <summary>
        /// The string is marshaled as a BSTR, and Value is marshaled as a VARIANT. The result is
        /// typed as the _Parameter view.
        /// </summary>
        [DispId(6)]
        _Parameter CreateParameter([MarshalAs(UnmanagedType.BStr)] string Name, DataTypeEnum Type, ParameterDirectionEnum Direction, int Size, object Value);
        [DispId(10)]
        void Cancel();
        /// <summary>
        /// The setter takes the typed _Connection view, so assigning needs an object already cast
        /// to that interface.
        /// </summary>
        _Connection ActiveConnection { [DispId(1)] get; [DispId(1)] set; }
        object CommandStream { [DispId(11)] get; [DispId(11)] set; }
        string CommandText { [DispId(2)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(2)] set; }
        int CommandTimeout { [DispId(3)] get; [DispId(3)] set; }
        CommandTypeEnum CommandType { [DispId(7)] get; [DispId(7)] set; }
        string Dialect { [DispId(12)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(12)] set; }
        string Name { [DispId(8)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(8)] set; }
        bool NamedParameters { [DispId(13)] [return: MarshalAs(UnmanagedType.VariantBool)] get; [DispId(13)] set; }
        Parameters Parameters { [DispId(0)] get; }
        bool Prepared { [DispId(4)] [return: MarshalAs(UnmanagedType.VariantBool)] get; [DispId(4)] set; }
		Properties Properties { [DispId(500)] get; }
        int State { [DispId(9)] get; }
	}
	#endregion

	#region _Connection
    /// <summary>
    /// Unlike the other dispatch interfaces here, this one lacks FNonExtensible, so the object's
    /// IDispatch may expose members beyond those declared. DefaultMember("ConnectionString")
    /// matches ConnectionString being at DispId 0.
    /// </summary>
    [Guid("00000550-0000-0010-8000-00AA006D2EA4"), ComImport, DefaultMember("ConnectionString"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface _Connection
	{
		[DispId(5)]
		void Close();
        /// <summary>
        /// Command text is marshaled as a BSTR. The affected-row count returns through an untyped
        /// out object, and the result is the _Recordset view.
        /// </summary>
        [DispId(6)]
        _Recordset Execute([MarshalAs(UnmanagedType.BStr)] string CommandText, out object RecordsAffected, int Options);
        [DispId(7)]
        int BeginTrans();
        [DispId(8)]
        void CommitTrans();
        [DispId(9)]
        void RollbackTrans();
        /// <summary>
        /// All four arguments are marked Optional, so languages that honor the attribute can omit
        /// any of them. The three strings are marshaled as BSTRs.
        /// </summary>
        [DispId(10)]
        void Open([Optional, MarshalAs(UnmanagedType.BStr)] string ConnectionString, [Optional, MarshalAs(UnmanagedType.BStr)] string UserID, [Optional, MarshalAs(UnmanagedType.BStr)] string Password, [Optional] int Options);
        /// <summary>
        /// Restrictions and SchemaID are untyped objects marshaled as VARIANTs. The caller chooses
        /// what to pass for each.
        /// </summary>
        [DispId(19)]
        _Recordset OpenSchema(SchemaEnum Schema, object Restrictions, object SchemaID);
        [DispId(21)]
        void Cancel();
        /// <summary>
        /// A raw int rather than an enumeration, so combining or testing bits is left to the
        /// caller.
        /// </summary>
        int Attributes { [DispId(14)] get; [DispId(14)] set; }
        int CommandTimeout { [DispId(2)] get; [DispId(2)] set; }
        string ConnectionString { [DispId(0)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(0)] set; }
        int ConnectionTimeout { [DispId(3)] get; [DispId(3)] set; }
        CursorLocationEnum CursorLocation { [DispId(15)] get; [DispId(15)] set; }
        string DefaultDatabase { [DispId(12)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(12)] set; }
        Errors Errors { [DispId(11)] get; }
        IsolationLevelEnum IsolationLevel { [DispId(13)] get; [DispId(13)] set; }
        ConnectModeEnum Mode { [DispId(16)] get; [DispId(16)] set; }
		Properties Properties { [DispId(500)] get; }
        string Provider { [DispId(17)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(17)] set; }
        /// <summary>
        /// Read-only, with no setter declared. Calling code can only observe the state.
        /// </summary>
        int State { [DispId(18)] get; }
        string Version { [DispId(4)] [return: MarshalAs(UnmanagedType.BStr)] get; }
	}
	#endregion

	#region _DynaCollection
    /// <summary>
    /// Redeclares the members of _Collection at the same DispIds instead of inheriting that
    /// interface. A _DynaCollection is therefore not assignable to _Collection, though it
    /// enumerates the same way.
    /// </summary>
    [Guid("00000513-0000-0010-8000-00AA006D2EA4"), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface _DynaCollection : IEnumerable
	{
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.IUnknown)]
        object _NewEnum();
        int Count { [DispId(1)] get; }
        [DispId(2)]
        void Refresh();
        /// <summary>
        /// Append marshals its argument as IDispatch. A managed object passed here must be
        /// exposable to COM through IDispatch.
        /// </summary>
        [DispId(0x60030000)]
        void Append([MarshalAs(UnmanagedType.IDispatch)] object Object);
        /// <summary>
        /// Index is an untyped object marshaled as a VARIANT, so the caller decides which kind of
        /// key to pass.
        /// </summary>
        [DispId(0x60030001)]
        void Delete(object Index);
	}
	#endregion

	#region _Parameter
    /// <summary>
    /// DefaultMember("Value") agrees with Value being at DispId 0, so late-bound code reading the
    /// parameter itself reads Value.
    /// </summary>
    [Guid("0000050C-0000-0010-8000-00AA006D2EA4"), ComImport, TypeLibType(TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), DefaultMember("Value"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface _Parameter
	{
		[DispId(7)]
		void AppendChunk(object Val);
        int Attributes { [DispId(8)] get; [DispId(8)] set; }
        ParameterDirectionEnum Direction { [DispId(3)] get; [DispId(3)] set; }
        string Name { [DispId(1)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(1)] set; }
        /// <summary>
        /// NumericScale and Precision are bytes, so each is limited to 0 through 255 on the managed
        /// side.
        /// </summary>
        byte NumericScale { [DispId(5)] get; [DispId(5)] set; }
        byte Precision { [DispId(4)] get; [DispId(4)] set; }
		Properties Properties { [DispId(500)] get; }
        int Size { [DispId(6)] get; [DispId(6)] set; }
        DataTypeEnum Type { [DispId(2)] get; [DispId(2)] set; }
        /// <summary>
        /// Value is an untyped object marshaled as a VARIANT in both directions. Its managed type
        /// depends on what the COM object stores.
        /// </summary>
        object Value { [DispId(0)] get; [DispId(0)] set; }
	}
	#endregion

	#endregion

}
