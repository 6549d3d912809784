/*
 * Implements the COM recordset event interface as a sink. Each of the eleven events gets a private
 * multicast delegate field, a synchronized add/remove event over it, Set and Clear methods that
 * assign the field outright, and the interface method the COM source calls. That method forwards
 * its arguments to the field when it is not null and otherwise returns. Unlike the connection
 * sink, the fields are private, so other code reaches them only through the events and the
 * Set/Clear methods.
 */
#pragma warning disable 1591

namespace CodeLib.ADODB
{
    /// <summary>
    /// No class interface is generated, so COM reaches the sink only through the recordset event
    /// interface it implements.
    /// </summary>
    [global::System.Runtime.InteropServices.ClassInterfaceAttribute((global::System.Runtime.InteropServices.ClassInterfaceType.None))]
    internal class RecordsetEvents_SinkHelper : CodeLib.ADODB.RecordsetEvents
    {
        /// <summary>
        /// Public so the code that advises the sink can pass it as Advise's out argument, as the
        /// connection provider does with its own sink; nothing in this class reads it.
        /// </summary>
        public int Cookie = 0;
        /// <summary>
        /// Private, so outside code cannot snapshot it the way the connection provider snapshots
        /// its sink's fields; a remove gives no sign of whether it took effect.
        /// </summary>
        private CodeLib.ADODB.RecordsetEvents_WillChangeFieldEventHandler WillChangeFieldEvent = null;
        public event CodeLib.ADODB.RecordsetEvents_WillChangeFieldEventHandler WillChangeFieldDelegate
        {
            // Locks this sink instance for the duration of the combine; removal below takes the
            // same lock.
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { WillChangeFieldEvent += value; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { WillChangeFieldEvent -= value; }
        }
        /// <summary>
        /// Replaces all WillChangeField handlers in one assignment without taking the instance
        /// lock.
        /// </summary>
        public void Set_WillChangeFieldDelegate(CodeLib.ADODB.RecordsetEvents_WillChangeFieldEventHandler deleg)
        { WillChangeFieldEvent = deleg; }
        public void Clear_WillChangeFieldDelegate()
        { WillChangeFieldEvent = null; }
        /// <summary>
        /// cFields and Fields are forwarded untouched, Fields as a plain object; only adStatus is
        /// by ref and comes back to the caller.
        /// </summary>
        void CodeLib.ADODB.RecordsetEvents.WillChangeField(
            int cFields,
            object Fields,
            ref CodeLib.ADODB.EventStatusEnum adStatus,
            CodeLib.ADODB._Recordset pRecordset)
        {
            // With no handlers the call returns and adStatus keeps the value the source passed in.
            if (WillChangeFieldEvent != null)
                WillChangeFieldEvent(cFields, Fields, ref adStatus, pRecordset);
        }

        /// <summary>
        /// Holds the FieldChangeComplete handlers.
        /// </summary>
        private CodeLib.ADODB.RecordsetEvents_FieldChangeCompleteEventHandler FieldChangeCompleteEvent = null;
        public event CodeLib.ADODB.RecordsetEvents_FieldChangeCompleteEventHandler FieldChangeCompleteDelegate
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { FieldChangeCompleteEvent += value; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { FieldChangeCompleteEvent -= value; }
        }
        public void Set_FieldChangeCompleteDelegate(CodeLib.ADODB.RecordsetEvents_FieldChangeCompleteEventHandler deleg)
        { FieldChangeCompleteEvent = deleg; }
        public void Clear_FieldChangeCompleteDelegate()
        { FieldChangeCompleteEvent = null; }
        /// <summary>
        /// Same field arguments as WillChangeField plus the error object; again only adStatus is by
        /// ref.
        /// </summary>
        void CodeLib.ADODB.RecordsetEvents.FieldChangeComplete(
            int cFields,
            object Fields,
            CodeLib.ADODB.Error pError,
            ref CodeLib.ADODB.EventStatusEnum adStatus,
            CodeLib.ADODB._Recordset pRecordset)
        {
            if (FieldChangeCompleteEvent != null)
                FieldChangeCompleteEvent(cFields, Fields, pError, ref adStatus, pRecordset);
        }

        /// <summary>
        /// Holds the WillChangeRecord handlers.
        /// </summary>
        private CodeLib.ADODB.RecordsetEvents_WillChangeRecordEventHandler WillChangeRecordEvent = null;
        public event CodeLib.ADODB.RecordsetEvents_WillChangeRecordEventHandler WillChangeRecordDelegate
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { WillChangeRecordEvent += value; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { WillChangeRecordEvent -= value; }
        }
        public void Set_WillChangeRecordDelegate(CodeLib.ADODB.RecordsetEvents_WillChangeRecordEventHandler deleg)
        { WillChangeRecordEvent = deleg; }
        public void Clear_WillChangeRecordDelegate()
        { WillChangeRecordEvent = null; }
        /// <summary>
        /// adReason and cRecords are passed by value; a handler answers only through adStatus.
        /// </summary>
        void CodeLib.ADODB.RecordsetEvents.WillChangeRecord(
            CodeLib.ADODB.EventReasonEnum adReason,
            int cRecords,
            ref CodeLib.ADODB.EventStatusEnum adStatus,
            CodeLib.ADODB._Recordset pRecordset)
        {
            if (WillChangeRecordEvent != null)
                WillChangeRecordEvent(adReason, cRecords, ref adStatus, pRecordset);
        }

        /// <summary>
        /// Holds the RecordChangeComplete handlers.
        /// </summary>
        private CodeLib.ADODB.RecordsetEvents_RecordChangeCompleteEventHandler RecordChangeCompleteEvent = null;
        public event CodeLib.ADODB.RecordsetEvents_RecordChangeCompleteEventHandler RecordChangeCompleteDelegate
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { RecordChangeCompleteEvent += value; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { RecordChangeCompleteEvent -= value; }
        }
        public void Set_RecordChangeCompleteDelegate(CodeLib.ADODB.RecordsetEvents_RecordChangeCompleteEventHandler deleg)
        { RecordChangeCompleteEvent = deleg; }
        public void Clear_RecordChangeCompleteDelegate()
        { RecordChangeCompleteEvent = null; }
        /// <summary>
        /// Adds the error object to WillChangeRecord's arguments; adStatus is still the only ref
        /// value.
        /// </summary>
        void CodeLib.ADODB.RecordsetEvents.RecordChangeComplete(
            CodeLib.ADODB.EventReasonEnum adReason,
            int cRecords,
            CodeLib.ADODB.Error pError,
            ref CodeLib.ADODB.EventStatusEnum adStatus,
            CodeLib.ADODB._Recordset pRecordset)
        {
            if (RecordChangeCompleteEvent != null)
                RecordChangeCompleteEvent(adReason, cRecords, pError, ref adStatus, pRecordset);
        }

        /// <summary>
        /// Holds the WillChangeRecordset handlers.
        /// </summary>
        private CodeLib.ADODB.RecordsetEvents_WillChangeRecordsetEventHandler WillChangeRecordsetEvent = null;
        public event CodeLib.ADODB.RecordsetEvents_WillChangeRecordsetEventHandler WillChangeRecordsetDelegate
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { WillChangeRecordsetEvent += value; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { WillChangeRecordsetEvent -= value; }
        }
        public void Set_WillChangeRecordsetDelegate(CodeLib.ADODB.RecordsetEvents_WillChangeRecordsetEventHandler deleg)
        { WillChangeRecordsetEvent = deleg; }
        public void Clear_WillChangeRecordsetDelegate()
        { WillChangeRecordsetEvent = null; }
        /// <summary>
        /// Only the reason, the status and the recordset are passed, with no count.
        /// </summary>
        void CodeLib.ADODB.RecordsetEvents.WillChangeRecordset(
            CodeLib.ADODB.EventReasonEnum adReason,
            ref CodeLib.ADODB.EventStatusEnum adStatus,
            CodeLib.ADODB._Recordset pRecordset)
        {
            if (WillChangeRecordsetEvent != null)
                WillChangeRecordsetEvent(adReason, ref adStatus, pRecordset);
        }

        /// <summary>
        /// Holds the RecordsetChangeComplete handlers.
        /// </summary>
        private CodeLib.ADODB.RecordsetEvents_RecordsetChangeCompleteEventHandler RecordsetChangeCompleteEvent = null;
        public event CodeLib.ADODB.RecordsetEvents_RecordsetChangeCompleteEventHandler RecordsetChangeCompleteDelegate
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { RecordsetChangeCompleteEvent += value; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { RecordsetChangeCompleteEvent -= value; }
        }
        public void Set_RecordsetChangeCompleteDelegate(CodeLib.ADODB.RecordsetEvents_RecordsetChangeCompleteEventHandler deleg)
        { RecordsetChangeCompleteEvent = deleg; }
        public void Clear_RecordsetChangeCompleteDelegate()
        { RecordsetChangeCompleteEvent = null; }
        /// <summary>
        /// The reason and error are by value and adStatus is by ref, as in the other completion
        /// methods.
        /// </summary>
        void CodeLib.ADODB.RecordsetEvents.RecordsetChangeComplete(
            CodeLib.ADODB.EventReasonEnum adReason,
            CodeLib.ADODB.Error pError,
            ref CodeLib.ADODB.EventStatusEnum adStatus,
            CodeLib.ADODB._Recordset pRecordset)
        {
            if (RecordsetChangeCompleteEvent != null)
                RecordsetChangeCompleteEvent(adReason, pError, ref adStatus, pRecordset);
        }

        /// <summary>
        /// Holds the WillMove handlers.
        /// </summary>
        private CodeLib.ADODB.RecordsetEvents_WillMoveEventHandler WillMoveEvent = null;
        public event CodeLib.ADODB.RecordsetEvents_WillMoveEventHandler WillMoveDelegate
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { WillMoveEvent += value; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { WillMoveEvent -= value; }
        }
        public void Set_WillMoveDelegate(CodeLib.ADODB.RecordsetEvents_WillMoveEventHandler deleg)
        { WillMoveEvent = deleg; }
        public void Clear_WillMoveDelegate()
        { WillMoveEvent = null; }
        /// <summary>
        /// Same argument shape as WillChangeRecordset: reason, ref status and recordset.
        /// </summary>
        void CodeLib.ADODB.RecordsetEvents.WillMove(
            CodeLib.ADODB.EventReasonEnum adReason,
            ref CodeLib.ADODB.EventStatusEnum adStatus,
            CodeLib.ADODB._Recordset pRecordset)
        {
            if (WillMoveEvent != null)
                WillMoveEvent(adReason, ref adStatus, pRecordset);
        }

        /// <summary>
        /// Holds the MoveComplete handlers.
        /// </summary>
        private CodeLib.ADODB.RecordsetEvents_MoveCompleteEventHandler MoveCompleteEvent = null;
        public event CodeLib.ADODB.RecordsetEvents_MoveCompleteEventHandler MoveCompleteDelegate
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { MoveCompleteEvent += value; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { MoveCompleteEvent -= value; }
        }
        public void Set_MoveCompleteDelegate(CodeLib.ADODB.RecordsetEvents_MoveCompleteEventHandler deleg)
        { MoveCompleteEvent = deleg; }
        public void Clear_MoveCompleteDelegate()
        { MoveCompleteEvent = null; }
        /// <summary>
        /// Adds the error object to WillMove's arguments.
        /// </summary>
        void CodeLib.ADODB.RecordsetEvents.MoveComplete(
            CodeLib.ADODB.EventReasonEnum adReason,
            CodeLib.ADODB.Error pError,
            ref CodeLib.ADODB.EventStatusEnum adStatus,
            CodeLib.ADODB._Recordset pRecordset)
        {
            if (MoveCompleteEvent != null)
                MoveCompleteEvent(adReason, pError, ref adStatus, pRecordset);
        }

        /// <summary>
        /// Holds the EndOfRecordset handlers.
        /// </summary>
        private CodeLib.ADODB.RecordsetEvents_EndOfRecordsetEventHandler EndOfRecordsetEvent = null;
        public event CodeLib.ADODB.RecordsetEvents_EndOfRecordsetEventHandler EndOfRecordsetDelegate
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { EndOfRecordsetEvent += value; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { EndOfRecordsetEvent -= value; }
        }
        public void Set_EndOfRecordsetDelegate(CodeLib.ADODB.RecordsetEvents_EndOfRecordsetEventHandler deleg)
        { EndOfRecordsetEvent = deleg; }
        public void Clear_EndOfRecordsetDelegate()
        { EndOfRecordsetEvent = null; }
        /// <summary>
        /// fMoreData is by ref as well as adStatus. If one handler sets it true and a second sets
        /// it false, the caller gets false, because each handler sees the value the previous one
        /// left.
        /// </summary>
        void CodeLib.ADODB.RecordsetEvents.EndOfRecordset(
            ref bool fMoreData,
            ref CodeLib.ADODB.EventStatusEnum adStatus,
            CodeLib.ADODB._Recordset pRecordset)
        {
            // Both ref arguments are forwarded with ref, so values assigned by handlers reach the
            // COM caller.
            if (EndOfRecordsetEvent != null)
                EndOfRecordsetEvent(ref fMoreData, ref adStatus, pRecordset);
        }

        /// <summary>
        /// Holds the FetchProgress handlers.
        /// </summary>
        private CodeLib.ADODB.RecordsetEvents_FetchProgressEventHandler FetchProgressEvent = null;
        public event CodeLib.ADODB.RecordsetEvents_FetchProgressEventHandler FetchProgressDelegate
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { FetchProgressEvent += value; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { FetchProgressEvent -= value; }
        }
        public void Set_FetchProgressDelegate(CodeLib.ADODB.RecordsetEvents_FetchProgressEventHandler deleg)
        { FetchProgressEvent = deleg; }
        public void Clear_FetchProgressDelegate()
        { FetchProgressEvent = null; }
        /// <summary>
        /// Progress and MaxProgress are by value; a handler reads them and can answer only through
        /// adStatus.
        /// </summary>
        void CodeLib.ADODB.RecordsetEvents.FetchProgress(
            int Progress,
            int MaxProgress,
            ref CodeLib.ADODB.EventStatusEnum adStatus,
            CodeLib.ADODB._Recordset pRecordset)
        {
            // Each handler in the list receives the same Progress and MaxProgress values.
            if (FetchProgressEvent != null)
                FetchProgressEvent(Progress, MaxProgress, ref adStatus, pRecordset);
        }

        /// <summary>
        /// Holds the FetchComplete handlers.
        /// </summary>
        private CodeLib.ADODB.RecordsetEvents_FetchCompleteEventHandler FetchCompleteEvent = null;
        public event CodeLib.ADODB.RecordsetEvents_FetchCompleteEventHandler FetchCompleteDelegate
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { FetchCompleteEvent += value; }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { FetchCompleteEvent -= value; }
        }
        public void Set_FetchCompleteDelegate(CodeLib.ADODB.RecordsetEvents_FetchCompleteEventHandler deleg)
        { FetchCompleteEvent = deleg; }
        public void Clear_FetchCompleteDelegate()
        { FetchCompleteEvent = null; }
        /// <summary>
        /// Only the error, the ref status and the recordset are passed.
        /// </summary>
        void CodeLib.ADODB.RecordsetEvents.FetchComplete(
            CodeLib.ADODB.Error pError,
            ref CodeLib.ADODB.EventStatusEnum adStatus,
            CodeLib.ADODB._Recordset pRecordset)
        {
            // As in every interface method here, a null field means the event is dropped and the
            // call returns at once.
            if (FetchCompleteEvent != null)
                FetchCompleteEvent(pError, ref adStatus, pRecordset);
        }
    }
}
#pragma warning restore 1591
