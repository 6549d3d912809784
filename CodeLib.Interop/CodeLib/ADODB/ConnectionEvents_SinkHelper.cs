/*
 * Implements the COM connection event interface as a sink that holds one multicast delegate per
 * event and forwards each incoming call to it. Each of the nine events has an internal field, a
 * synchronized add/remove event over that field, Set and Clear methods that assign the field
 * directly, and the interface method the COM source calls. The event provider above advises one
 * instance, stores the Advise cookie in Cookie and reads the fields to see whether a remove took
 * effect. A call for an event with no handlers returns without doing anything.
 */
#pragma warning disable 1591

namespace CodeLib.ADODB
{
    /// <summary>
    /// With ClassInterfaceType.None no class interface is generated, so COM sees this object only
    /// through the interfaces it implements.
    /// </summary>
    [global::System.Runtime.InteropServices.ClassInterfaceAttribute((global::System.Runtime.InteropServices.ClassInterfaceType.None))]
    internal class ConnectionEvents_SinkHelper : CodeLib.ADODB.ConnectionEvents
    {
        /// <summary>
        /// The provider writes it as the out argument of Advise and passes it to Unadvise; it stays
        /// 0 until then.
        /// </summary>
        public int Cookie = 0;
        /// <summary>
        /// Internal rather than private, so the provider can compare this reference before and
        /// after a remove.
        /// </summary>
        internal CodeLib.ADODB.ConnectionEvents_InfoMessageEventHandler InfoMessageEvent = null;
        public event CodeLib.ADODB.ConnectionEvents_InfoMessageEventHandler InfoMessageDelegate
        {
            // Synchronized makes the accessor lock on this sink instance, so concurrent adds and
            // removes do not lose a combine.
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { InfoMessageEvent += value; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { InfoMessageEvent -= value; }
        }
        /// <summary>
        /// Assigns the field directly, outside the synchronized accessors, replacing every handler
        /// already combined there.
        /// </summary>
        public void Set_InfoMessageDelegate(CodeLib.ADODB.ConnectionEvents_InfoMessageEventHandler deleg)
        { InfoMessageEvent = deleg; }
        /// <summary>
        /// Drops all InfoMessage handlers at once; the provider's shared count does not change.
        /// </summary>
        public void Clear_InfoMessageDelegate()
        { InfoMessageEvent = null; }
        /// <summary>
        /// Called by the COM source. With several handlers, each runs in turn and sees the adStatus
        /// the previous one left, and the last value goes back to the caller.
        /// </summary>
        void CodeLib.ADODB.ConnectionEvents.InfoMessage(
            CodeLib.ADODB.Error pError,
            ref CodeLib.ADODB.EventStatusEnum adStatus,
            CodeLib.ADODB._Connection pConnection)
        {
            // Null means no handler was ever added or the last one was removed; the call then
            // returns with adStatus unchanged.
            if (InfoMessageEvent != null)
                InfoMessageEvent(pError, ref adStatus, pConnection);
        }

        /// <summary>
        /// Holds the BeginTransComplete handlers; like the other fields here it is internal so the
        /// provider can read it.
        /// </summary>
        internal CodeLib.ADODB.ConnectionEvents_BeginTransCompleteEventHandler BeginTransCompleteEvent = null;
        public event CodeLib.ADODB.ConnectionEvents_BeginTransCompleteEventHandler BeginTransCompleteDelegate
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { BeginTransCompleteEvent += value; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { BeginTransCompleteEvent -= value; }
        }
        public void Set_BeginTransCompleteDelegate(CodeLib.ADODB.ConnectionEvents_BeginTransCompleteEventHandler deleg)
        { BeginTransCompleteEvent = deleg; }
        public void Clear_BeginTransCompleteDelegate()
        { BeginTransCompleteEvent = null; }
        /// <summary>
        /// TransactionLevel and pError are passed by value; only adStatus can be written back to
        /// the caller.
        /// </summary>
        void CodeLib.ADODB.ConnectionEvents.BeginTransComplete(
            int TransactionLevel,
            CodeLib.ADODB.Error pError,
            ref CodeLib.ADODB.EventStatusEnum adStatus,
            CodeLib.ADODB._Connection pConnection)
        {
            // Arguments are forwarded in the order they arrive.
            if (BeginTransCompleteEvent != null)
                BeginTransCompleteEvent(TransactionLevel, pError, ref adStatus, pConnection);
        }

        /// <summary>
        /// Holds the CommitTransComplete handlers.
        /// </summary>
        internal CodeLib.ADODB.ConnectionEvents_CommitTransCompleteEventHandler CommitTransCompleteEvent = null;
        public event CodeLib.ADODB.ConnectionEvents_CommitTransCompleteEventHandler CommitTransCompleteDelegate
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { CommitTransCompleteEvent += value; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { CommitTransCompleteEvent -= value; }
        }
        /// <summary>
        /// Like the other Set methods, this replaces the whole invocation list in one assignment.
        /// </summary>
        public void Set_CommitTransCompleteDelegate(CodeLib.ADODB.ConnectionEvents_CommitTransCompleteEventHandler deleg)
        { CommitTransCompleteEvent = deleg; }
        public void Clear_CommitTransCompleteDelegate()
        { CommitTransCompleteEvent = null; }
        /// <summary>
        /// Only adStatus is passed by ref, so it is the only value a handler can send back.
        /// </summary>
        void CodeLib.ADODB.ConnectionEvents.CommitTransComplete(
            CodeLib.ADODB.Error pError,
            ref CodeLib.ADODB.EventStatusEnum adStatus,
            CodeLib.ADODB._Connection pConnection)
        {
            if (CommitTransCompleteEvent != null)
                CommitTransCompleteEvent(pError, ref adStatus, pConnection);
        }

        /// <summary>
        /// Holds the RollbackTransComplete handlers.
        /// </summary>
        internal CodeLib.ADODB.ConnectionEvents_RollbackTransCompleteEventHandler RollbackTransCompleteEvent = null;
        public event CodeLib.ADODB.ConnectionEvents_RollbackTransCompleteEventHandler RollbackTransCompleteDelegate
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { RollbackTransCompleteEvent += value; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { RollbackTransCompleteEvent -= value; }
        }
        public void Set_RollbackTransCompleteDelegate(CodeLib.ADODB.ConnectionEvents_RollbackTransCompleteEventHandler deleg)
        { RollbackTransCompleteEvent = deleg; }
        public void Clear_RollbackTransCompleteDelegate()
        { RollbackTransCompleteEvent = null; }
        /// <summary>
        /// Same shape as the commit method: error, status and connection, with status passed by
        /// ref.
        /// </summary>
        void CodeLib.ADODB.ConnectionEvents.RollbackTransComplete(
            CodeLib.ADODB.Error pError,
            ref CodeLib.ADODB.EventStatusEnum adStatus,
            CodeLib.ADODB._Connection pConnection)
        {
            if (RollbackTransCompleteEvent != null)
                RollbackTransCompleteEvent(pError, ref adStatus, pConnection);
        }

        /// <summary>
        /// Holds the WillExecute handlers.
        /// </summary>
        internal CodeLib.ADODB.ConnectionEvents_WillExecuteEventHandler WillExecuteEvent = null;
        public event CodeLib.ADODB.ConnectionEvents_WillExecuteEventHandler WillExecuteDelegate
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { WillExecuteEvent += value; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { WillExecuteEvent -= value; }
        }
        public void Set_WillExecuteDelegate(CodeLib.ADODB.ConnectionEvents_WillExecuteEventHandler deleg)
        { WillExecuteEvent = deleg; }
        public void Clear_WillExecuteDelegate()
        { WillExecuteEvent = null; }
        /// <summary>
        /// Source, CursorType, LockType, Options and adStatus are ref, so values a handler assigns
        /// go back to the COM caller; a second handler sees whatever the first one left.
        /// </summary>
        void CodeLib.ADODB.ConnectionEvents.WillExecute(
            ref string Source,
            ref CodeLib.ADODB.CursorTypeEnum CursorType,
            ref CodeLib.ADODB.LockTypeEnum LockType,
            ref int Options,
            ref CodeLib.ADODB.EventStatusEnum adStatus,
            CodeLib.ADODB._Command pCommand,
            CodeLib.ADODB._Recordset pRecordset,
            CodeLib.ADODB._Connection pConnection)
        {
            // Every ref argument is passed on with ref, so nothing a handler assigns is lost on
            // the way back.
            if (WillExecuteEvent != null)
                WillExecuteEvent(ref Source, ref CursorType, ref LockType, ref Options, ref adStatus, pCommand, pRecordset, pConnection);
        }

        /// <summary>
        /// Holds the ExecuteComplete handlers.
        /// </summary>
        internal CodeLib.ADODB.ConnectionEvents_ExecuteCompleteEventHandler ExecuteCompleteEvent = null;
        public event CodeLib.ADODB.ConnectionEvents_ExecuteCompleteEventHandler ExecuteCompleteDelegate
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { ExecuteCompleteEvent += value; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { ExecuteCompleteEvent -= value; }
        }
        public void Set_ExecuteCompleteDelegate(CodeLib.ADODB.ConnectionEvents_ExecuteCompleteEventHandler deleg)
        { ExecuteCompleteEvent = deleg; }
        public void Clear_ExecuteCompleteDelegate()
        { ExecuteCompleteEvent = null; }
        /// <summary>
        /// RecordsAffected, the error and the objects are passed by value; only adStatus can be
        /// changed by a handler.
        /// </summary>
        void CodeLib.ADODB.ConnectionEvents.ExecuteComplete(
            int RecordsAffected,
            CodeLib.ADODB.Error pError,
            ref CodeLib.ADODB.EventStatusEnum adStatus,
            CodeLib.ADODB._Command pCommand,
            CodeLib.ADODB._Recordset pRecordset,
            CodeLib.ADODB._Connection pConnection)
        {
            if (ExecuteCompleteEvent != null)
                ExecuteCompleteEvent(RecordsAffected, pError, ref adStatus, pCommand, pRecordset, pConnection);
        }

        /// <summary>
        /// Holds the WillConnect handlers.
        /// </summary>
        internal CodeLib.ADODB.ConnectionEvents_WillConnectEventHandler WillConnectEvent = null;
        public event CodeLib.ADODB.ConnectionEvents_WillConnectEventHandler WillConnectDelegate
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { WillConnectEvent += value; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { WillConnectEvent -= value; }
        }
        public void Set_WillConnectDelegate(CodeLib.ADODB.ConnectionEvents_WillConnectEventHandler deleg)
        { WillConnectEvent = deleg; }
        public void Clear_WillConnectDelegate()
        { WillConnectEvent = null; }
        /// <summary>
        /// ConnectionString, UserID, Password and Options arrive by ref, so a handler can replace
        /// them and the new values return to the COM caller.
        /// </summary>
        void CodeLib.ADODB.ConnectionEvents.WillConnect(
            ref string ConnectionString,
            ref string UserID,
            ref string Password,
            ref int Options,
            ref CodeLib.ADODB.EventStatusEnum adStatus,
            CodeLib.ADODB._Connection pConnection)
        {
            if (WillConnectEvent != null)
                WillConnectEvent(ref ConnectionString, ref UserID, ref Password, ref Options, ref adStatus, pConnection);
        }

        /// <summary>
        /// Holds the ConnectComplete handlers.
        /// </summary>
        internal CodeLib.ADODB.ConnectionEvents_ConnectCompleteEventHandler ConnectCompleteEvent = null;
        public event CodeLib.ADODB.ConnectionEvents_ConnectCompleteEventHandler ConnectCompleteDelegate
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { ConnectCompleteEvent += value; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { ConnectCompleteEvent -= value; }
        }
        public void Set_ConnectCompleteDelegate(CodeLib.ADODB.ConnectionEvents_ConnectCompleteEventHandler deleg)
        { ConnectCompleteEvent = deleg; }
        public void Clear_ConnectCompleteDelegate()
        { ConnectCompleteEvent = null; }
        /// <summary>
        /// Same status and connection pair as the other completion methods, plus the error object.
        /// </summary>
        void CodeLib.ADODB.ConnectionEvents.ConnectComplete(
            CodeLib.ADODB.Error pError,
            ref CodeLib.ADODB.EventStatusEnum adStatus,
            CodeLib.ADODB._Connection pConnection)
        {
            if (ConnectCompleteEvent != null)
                ConnectCompleteEvent(pError, ref adStatus, pConnection);
        }

        /// <summary>
        /// Holds the handlers for the interface's Disconnect event; the provider's private
        /// Disconnect method is a separate member.
        /// </summary>
        internal CodeLib.ADODB.ConnectionEvents_DisconnectEventHandler DisconnectEvent = null;
        public event CodeLib.ADODB.ConnectionEvents_DisconnectEventHandler DisconnectDelegate
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { DisconnectEvent += value; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { DisconnectEvent -= value; }
        }
        public void Set_DisconnectDelegate(CodeLib.ADODB.ConnectionEvents_DisconnectEventHandler deleg)
        { DisconnectEvent = deleg; }
        public void Clear_DisconnectDelegate()
        { DisconnectEvent = null; }
        /// <summary>
        /// Takes only the status and the connection; adStatus is the one value a handler can send
        /// back.
        /// </summary>
        void CodeLib.ADODB.ConnectionEvents.Disconnect(
            ref CodeLib.ADODB.EventStatusEnum adStatus,
            CodeLib.ADODB._Connection pConnection)
        {
            if (DisconnectEvent != null)
                DisconnectEvent(ref adStatus, pConnection);
        }
    }
}
#pragma warning restore 1591
