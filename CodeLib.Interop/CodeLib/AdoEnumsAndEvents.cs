/*
 * Declares two CodeLib event delegates and, under CodeLib.ADODB, the ADO constants and COM
 * interface shapes the runtime needs to marshal calls into the ADO component. Several enums here
 * are parameter or property types of _Record, _Recordset and _Stream. The construction interfaces
 * hand out the OLE DB objects behind ADO objects as raw IUnknown references. Connection events
 * appear three ways: a managed event interface for subscribing with delegates, a vtable sink and a
 * dispatch sink. All three share one parameter list per event.
 */
using CodeLib.ADODB;
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace CodeLib {
    #region Public Delegates
    /// <summary>Used with selectionchange events.</summary>
    public delegate void SelectionChangedEventHandler(object sender, SelectionChangedEventArgs e);

    /// <summary>Used with ValidationFailed events.</summary>
    public delegate void ValidationFailedEventHandler(object sender, ValidationFailedEventArgs e);
    #endregion Public Delegates
}

namespace CodeLib.ADODB {
    #region Enums
    /// <summary>
    /// COM interop declarations for ADO. The Guid values and the numeric members must match the ADO
    /// type library exactly, because COM passes these as raw integers.
    /// </summary>
    [TypeLibType((short) 0), Guid("0000054B-0000-0010-8000-00AA006D2EA4")]
    public enum ADCPROP_ASYNCTHREADPRIORITY_ENUM : int
    {
        /// <summary>
        /// Priorities rise with the number, from 1 for lowest to 5 for highest; there is no 0
        /// member, so the default value of this type names no priority.
        /// </summary>
        adPriorityLowest    = 1,
        adPriorityBelowNormal = 2,
        adPriorityNormal    = 3,
        adPriorityAboveNormal = 4,
        adPriorityHighest   = 5
    }
    [TypeLibType((short) 0), Guid("00000554-0000-0010-8000-00AA006D2EA4")]
    public enum ADCPROP_AUTORECALC_ENUM : int
    {
        adRecalcUpFront     = 0,
        adRecalcAlways      = 1
    }

    [TypeLibType((short) 0), Guid("0000054A-0000-0010-8000-00AA006D2EA4")]
    public enum ADCPROP_UPDATECRITERIA_ENUM : int
    {
        /// <summary>
        /// adCriteriaKey is 0, so an unassigned field of this type reads as adCriteriaKey rather
        /// than as no value.
        /// </summary>
        adCriteriaKey       = 0,
        adCriteriaAllCols   = 1,
        adCriteriaUpdCols   = 2,
        adCriteriaTimeStamp = 3
    }

    [Guid("00000553-0000-0010-8000-00AA006D2EA4"), TypeLibType((short) 0)]
    public enum ADCPROP_UPDATERESYNC_ENUM : int
    {
        /// <summary>
        /// These members are single-bit flags that can be ORed, but the enum has no Flags
        /// attribute, so a combination such as adResyncConflicts | adResyncInserts (2 | 8 = 10)
        /// prints as 10 from ToString.
        /// </summary>
        adResyncNone        = 0,
        adResyncAutoIncrement = 1,
        adResyncConflicts   = 2,
        adResyncUpdates     = 4,
        adResyncInserts     = 8,
        /// <summary>
        /// adResyncAll is 15, the bitwise OR of the four flags above it (1|2|4|8).
        /// </summary>
        adResyncAll         = 15
    }

    [TypeLibType((short) 0), Guid("0000052E-0000-0010-8000-00AA006D2EA4")]
    public enum CommandTypeEnum : int
    {   
        /// <summary>
        /// -1 equals the Options value that _Recordset.Open passes when the caller omits that
        /// argument.
        /// </summary>
        adCmdUnspecified    = -1,
        /// <summary>
        /// Values are not in ascending order; each member keeps the number ADO assigns to it, so
        /// reordering them would be harmless but renumbering would not.
        /// </summary>
        adCmdUnknown        = 8,
        /// <summary>
        /// adCmdText, adCmdTable and adCmdStoredProc are 1, 2 and 4, separate bits below
        /// adCmdUnknown's 8.
        /// </summary>
        adCmdText           = 1,
        adCmdTable          = 2,
        adCmdStoredProc     = 4,
        /// <summary>
        /// adCmdFile and adCmdTableDirect sit on their own higher bits, 256 and 512, clear of the
        /// low values.
        /// </summary>
        adCmdFile           = 256,
        adCmdTableDirect    = 512
    }
    
    [Guid("00000545-0000-0010-8000-00AA006D2EA4"), TypeLibType((short) 0)]
    public enum CompareEnum : int
    {
        /// <summary>
        /// _Recordset.CompareBookmarks returns one of these, so code comparing bookmarks must
        /// handle adCompareNotEqual and adCompareNotComparable as well as less, equal and greater.
        /// </summary>
        adCompareLessThan   = 0,
        adCompareEqual      = 1,
        adCompareGreaterThan = 2,
        adCompareNotEqual   = 3,
        adCompareNotComparable = 4
    }

    [TypeLibType((short) 0), Guid("00000521-0000-0010-8000-00AA006D2EA4")]
    public enum ConnectModeEnum : int
    {
        /// <summary>
        /// adModeUnknown is 0, and adModeReadWrite (3) equals adModeRead | adModeWrite (1 | 2).
        /// _Record.Open, _Stream.Open and the Mode property of both take this type.
        /// </summary>
        adModeUnknown       = 0,
        adModeRead          = 1,
        adModeWrite         = 2,
        adModeReadWrite     = 3,
        adModeShareDenyRead = 4,
        adModeShareDenyWrite = 8,
        /// <summary>
        /// adModeShareExclusive is 12, the combination of ShareDenyRead (4) and ShareDenyWrite (8).
        /// </summary>
        adModeShareExclusive = 12,
        adModeShareDenyNone = 16,
        /// <summary>
        /// 4194304 is 0x400000, a single bit far above the sharing flags, so it can be ORed with
        /// them without overlap.
        /// </summary>
        adModeRecursive     = 4194304
    }

    [Guid("00000541-0000-0010-8000-00AA006D2EA4"), TypeLibType((short) 0)]
    public enum ConnectOptionEnum : int
    {
        /// <summary>
        /// Only two values exist, and -1 leaves the option unspecified.
        /// </summary>
        adConnectUnspecified = -1,
        adAsyncConnect      = 16
    }
    [Guid("00000520-0000-0010-8000-00AA006D2EA4"), TypeLibType((short) 0)]
    public enum ConnectPromptEnum : int
    {
        /// <summary>
        /// Numbering starts at 1, so 0, the default value of this type, is not a member.
        /// </summary>
        adPromptAlways      = 1,
        adPromptComplete    = 2,
        adPromptCompleteRequired = 3,
        adPromptNever       = 4
    }
    [Guid("0000052F-0000-0010-8000-00AA006D2EA4"), TypeLibType((short) 0)]
    public enum CursorLocationEnum : int
    {
        /// <summary>
        /// _Recordset.CursorLocation is read and written as this type.
        /// </summary>
        adUseNone           = 1,
        adUseServer         = 2,
        adUseClient         = 3,
        /// <summary>
        /// adUseClientBatch and adUseClient share the value 3, so the two names cannot be told
        /// apart at run time.
        /// </summary>
        adUseClientBatch    = 3
    }

    [TypeLibType((short) 0), Guid("00000543-0000-0010-8000-00AA006D2EA4")]
    public enum AffectEnum : int
    {
        /// <summary>
        /// Delete, UpdateBatch, CancelBatch, Resync and _xResync on _Recordset take this value as
        /// their AffectRecords argument.
        /// </summary>
        adAffectCurrent     = 1,
        adAffectGroup       = 2,
        adAffectAll         = 3,
        adAffectAllChapters = 4
    }

    /// <summary>
    /// This enum carries no Guid, unlike the others in the block.
    /// </summary>
    [TypeLibType((short) 0)]
    public enum BookmarkEnum : int
    {
        /// <summary>
        /// adBookmarkCurrent is 0, so the default value of this type equals adBookmarkCurrent.
        /// </summary>
        adBookmarkCurrent   = 0,
        adBookmarkFirst     = 1,
        adBookmarkLast      = 2
    }

    [Guid("00000574-0000-0010-8000-00AA006D2EA4"), TypeLibType((short) 0)]
    public enum CopyRecordOptionsEnum : int
    {
        /// <summary>
        /// _Record.CopyRecord takes this as its Options. The positive members are separate bits, so
        /// adCopyOverWrite | adCopyNonRecursive gives 3, and -1 stands apart from them.
        /// </summary>
        adCopyUnspecified   = -1,
        adCopyOverWrite     = 1,
        adCopyAllowEmulation = 4,
        /// <summary>
        /// adCopyNonRecursive is 2 although it is listed after 4; each value is set explicitly, so
        /// list order has no effect.
        /// </summary>
        adCopyNonRecursive  = 2
    }

    #endregion Enums

    #region Interfaces

    #region ADOCommandConstruction

    /// <summary>
    /// InterfaceType 1 is an IUnknown-based vtable interface, so the order of the methods must
    /// follow the native vtable order.
    /// </summary>
    [ComImport, TypeLibType((short) 512), Guid("00000517-0000-0010-8000-00AA006D2EA4"), InterfaceType((short) 1)]
    public interface ADOCommandConstruction
    {
        /// <summary>
        /// The get comes first and the put second; swapping the two declarations would send each
        /// call to the other slot.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IUnknown)]
        object OLEDBCommand();
        void put_OLEDBCommand([In, MarshalAs(UnmanagedType.IUnknown)] object ppOLEDBCommand);
    }

    #endregion

    #region ADORecordCOnst

    /// <summary>
    /// Managed code calls dual interfaces through the vtable, so the members stand in their
    /// native order, which their DispIds follow.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FRestricted | TypeLibTypeFlags.FDispatchable), Guid("00000567-0000-0010-8000-00AA006D2EA4"), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface ADORecordConstruction
    {
        /// <summary>
        /// Row is read back as a raw IUnknown, not as an IDispatch wrapper.
        /// </summary>
        [DispId(0x60020000)]
        object Row { [return: MarshalAs(UnmanagedType.IUnknown)] get; set; }
        /// <summary>
        /// ParentRow has only a setter, so managed code can assign it but never read it back.
        /// </summary>
        [DispId(0x60020002)]
        object ParentRow { set; }
    }

    #endregion

    #region ADORecordsetConstruction

    [ComImport, Guid("00000283-0000-0010-8000-00AA006D2EA4"), TypeLibType(TypeLibTypeFlags.FRestricted | TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface ADORecordsetConstruction
    {
        /// <summary>
        /// Rowset, Chapter and RowPosition use 0x60020000, 0x60020002 and 0x60020004; giving two
        /// properties the same id would send calls to the wrong member.
        /// </summary>
        [DispId(0x60020000)]
        object Rowset { [return: MarshalAs(UnmanagedType.IUnknown)] get; set; }
        /// <summary>
        /// Chapter is a plain int, passed without any MarshalAs override.
        /// </summary>
        [DispId(0x60020002)]
        int Chapter { get; set; }
        [DispId(0x60020004)]
        object RowPosition { [return: MarshalAs(UnmanagedType.IUnknown)] get; set; }
    }

    #endregion

    #region ADOStreamConstruction

    [ComImport, Guid("00000568-0000-0010-8000-00AA006D2EA4"), TypeLibType(TypeLibTypeFlags.FRestricted | TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface ADOStreamConstruction
    {
        /// <summary>
        /// The getter returns the wrapped stream as a raw IUnknown.
        /// </summary>
        [DispId(0x60020000)]
        object Stream { [return: MarshalAs(UnmanagedType.IUnknown)] get; set; }
    }

    #endregion

    #region ConnectionEvents

    /// <summary>
    /// The event-side interface that lets .NET code subscribe to ConnectionEvents through the given
    /// event provider; it is hidden from COM.
    /// </summary>
    [ComEventInterface(typeof(ConnectionEvents), typeof(ConnectionEvents_EventProvider)), ComVisible(false)]
    public interface ConnectionEvents_Event
    {
        /// <summary>
        /// Adding a handler to one of these events goes through the provider named in
        /// ComEventInterface, and each delegate's parameters match the same-named method on
        /// ConnectionEvents.
        /// </summary>
        event ConnectionEvents_InfoMessageEventHandler InfoMessage;
        event ConnectionEvents_BeginTransCompleteEventHandler BeginTransComplete;
        event ConnectionEvents_CommitTransCompleteEventHandler CommitTransComplete;
        event ConnectionEvents_RollbackTransCompleteEventHandler RollbackTransComplete;
        event ConnectionEvents_WillExecuteEventHandler WillExecute;
        event ConnectionEvents_ExecuteCompleteEventHandler ExecuteComplete;
        event ConnectionEvents_WillConnectEventHandler WillConnect;
        event ConnectionEvents_ConnectCompleteEventHandler ConnectComplete;
        event ConnectionEvents_DisconnectEventHandler Disconnect;
    }

    /// <summary>
    /// The ref EventStatusEnum parameters are in/out, so a handler can change the status it sends
    /// back to ADO.
    /// </summary>
    public delegate void ConnectionEvents_InfoMessageEventHandler(Error pError, [In, Out] ref EventStatusEnum adStatus, _Connection pConnection);

    /// <summary>
    /// BeginTransComplete is the only event that carries a transaction level, and it comes ahead of
    /// the error.
    /// </summary>
    public delegate void ConnectionEvents_BeginTransCompleteEventHandler(int TransactionLevel, Error pError, [In, Out] ref EventStatusEnum adStatus, _Connection pConnection);

    public delegate void ConnectionEvents_CommitTransCompleteEventHandler(Error pError, [In, Out] ref EventStatusEnum adStatus, _Connection pConnection);

    public delegate void ConnectionEvents_RollbackTransCompleteEventHandler(Error pError, [In, Out] ref EventStatusEnum adStatus, _Connection pConnection);

    /// <summary>
    /// Source travels as a BSTR in both directions. Every parameter before pCommand is in/out, so a
    /// handler can rewrite the command text, cursor type, lock type and options it sends back.
    /// </summary>
    public delegate void ConnectionEvents_WillExecuteEventHandler([In, Out, MarshalAs(UnmanagedType.BStr)] ref string Source, [In, Out] ref CursorTypeEnum CursorType, [In, Out] ref LockTypeEnum LockType, [In, Out] ref int Options, [In, Out] ref EventStatusEnum adStatus, _Command pCommand, _Recordset pRecordset, _Connection pConnection);

    /// <summary>
    /// RecordsAffected arrives by value, so a handler's change to it goes nowhere.
    /// </summary>
    public delegate void ConnectionEvents_ExecuteCompleteEventHandler(int RecordsAffected, Error pError, [In, Out] ref EventStatusEnum adStatus, _Command pCommand, _Recordset pRecordset, _Connection pConnection);

    /// <summary>
    /// ConnectionString, UserID and Password are in/out BSTRs, so a handler can replace any of them
    /// before they return to ADO.
    /// </summary>
    public delegate void ConnectionEvents_WillConnectEventHandler([In, Out, MarshalAs(UnmanagedType.BStr)] ref string ConnectionString, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string UserID, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string Password, [In, Out] ref int Options, [In, Out] ref EventStatusEnum adStatus, _Connection pConnection);

    public delegate void ConnectionEvents_ConnectCompleteEventHandler(Error pError, [In, Out] ref EventStatusEnum adStatus, _Connection pConnection);

    /// <summary>
    /// Disconnect carries no Error, only the status and the connection.
    /// </summary>
    public delegate void ConnectionEvents_DisconnectEventHandler([In, Out] ref EventStatusEnum adStatus, _Connection pConnection);

    /// <summary>
    /// A vtable form of the connection events. Calls bind by slot, so the order of these methods
    /// must match the native interface.
    /// </summary>
    [ComImport, System.Reflection.DefaultMember("InfoMessage"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("00000402-0000-0010-8000-00AA006D2EA4"), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface ConnectionEventsVt
    {
        /// <summary>
        /// Being IUnknown-based, these methods carry no DispIds, and their parameter lists equal
        /// those of the delegates above.
        /// </summary>
        void InfoMessage(Error pError, [In, Out] ref EventStatusEnum adStatus, _Connection pConnection);
        void BeginTransComplete(int TransactionLevel, Error pError, [In, Out] ref EventStatusEnum adStatus, _Connection pConnection);
        void CommitTransComplete(Error pError, [In, Out] ref EventStatusEnum adStatus, _Connection pConnection);
        void RollbackTransComplete(Error pError, [In, Out] ref EventStatusEnum adStatus, _Connection pConnection);
        void WillExecute([In, Out, MarshalAs(UnmanagedType.BStr)] ref string Source, [In, Out] ref CursorTypeEnum CursorType, [In, Out] ref LockTypeEnum LockType, [In, Out] ref int Options, [In, Out] ref EventStatusEnum adStatus, _Command pCommand, _Recordset pRecordset, _Connection pConnection);
        void ExecuteComplete(int RecordsAffected, Error pError, [In, Out] ref EventStatusEnum adStatus, _Command pCommand, _Recordset pRecordset, _Connection pConnection);
        void WillConnect([In, Out, MarshalAs(UnmanagedType.BStr)] ref string ConnectionString, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string UserID, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string Password, [In, Out] ref int Options, [In, Out] ref EventStatusEnum adStatus, _Connection pConnection);
        void ConnectComplete(Error pError, [In, Out] ref EventStatusEnum adStatus, _Connection pConnection);
        void Disconnect([In, Out] ref EventStatusEnum adStatus, _Connection pConnection);
    }

    /// <summary>
    /// The dispatch form of the same events. Commit is DispId 3 and Rollback is 2, the reverse of
    /// their declaration order, and these numbers must not change.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsDual), System.Reflection.DefaultMember("InfoMessage"), Guid("00000400-0000-0010-8000-00AA006D2EA4")]
    public interface ConnectionEvents
    {
        /// <summary>
        /// DispId 0 is the default dispatch member, which agrees with the DefaultMember attribute
        /// naming InfoMessage.
        /// </summary>
        [DispId(0)]
        void InfoMessage(Error pError, [In, Out] ref EventStatusEnum adStatus, _Connection pConnection);
        [DispId(1)]
        void BeginTransComplete(int TransactionLevel, Error pError, [In, Out] ref EventStatusEnum adStatus, _Connection pConnection);
        [DispId(3)]
        void CommitTransComplete(Error pError, [In, Out] ref EventStatusEnum adStatus, _Connection pConnection);
        [DispId(2)]
        void RollbackTransComplete(Error pError, [In, Out] ref EventStatusEnum adStatus, _Connection pConnection);
        /// <summary>
        /// From WillExecute onward the DispIds follow declaration order again, running from 4 to 8.
        /// </summary>
        [DispId(4)]
        void WillExecute([In, Out, MarshalAs(UnmanagedType.BStr)] ref string Source, [In, Out] ref CursorTypeEnum CursorType, [In, Out] ref LockTypeEnum LockType, [In, Out] ref int Options, [In, Out] ref EventStatusEnum adStatus, _Command pCommand, _Recordset pRecordset, _Connection pConnection);
        [DispId(5)]
        void ExecuteComplete(int RecordsAffected, Error pError, [In, Out] ref EventStatusEnum adStatus, _Command pCommand, _Recordset pRecordset, _Connection pConnection);
        [DispId(6)]
        void WillConnect([In, Out, MarshalAs(UnmanagedType.BStr)] ref string ConnectionString, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string UserID, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string Password, [In, Out] ref int Options, [In, Out] ref EventStatusEnum adStatus, _Connection pConnection);
        [DispId(7)]
        void ConnectComplete(Error pError, [In, Out] ref EventStatusEnum adStatus, _Connection pConnection);
        /// <summary>
        /// Disconnect takes the highest id, 8, and like the vtable form has no Error parameter.
        /// </summary>
        [DispId(8)]
        void Disconnect([In, Out] ref EventStatusEnum adStatus, _Connection pConnection);
    }

    #endregion ConnectionEvents

    #endregion Interfaces
}
