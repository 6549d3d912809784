/*
 * Bridges .NET event subscriptions on the connection event interface to a COM connection point.
 * The first handler added to any of the nine events finds the connection point, creates one shared
 * sink and advises it. Later handlers are only combined into that sink's delegate fields. Each
 * successful add raises one counter shared by all events, and each remove that really takes a
 * handler off lowers it through CheckDisconnect, which unadvises the sink at zero. Adds, removes
 * and Disconnect all take the monitor on this instance, so the sink, the connection point and the
 * counter change together. Dispose and the finalizer both end in Disconnect.
 */
namespace CodeLib.ADODB
{
    #pragma warning disable 1591

    using System;
    using System.Runtime.InteropServices;
    using System.Threading;

    // encapsulates the event connectivity
    internal class ConnectionEvents_EventProvider : IDisposable, CodeLib.ADODB.ConnectionEvents_Event
    {
        /// <summary>
        /// The source object's container, cast once in the constructor; Connect asks it for the
        /// connection point whenever the sink has to be advised afresh.
        /// </summary>
        private UCOMIConnectionPointContainer ConnectionPointContainer;
        /// <summary>
        /// Connect treats a non-null value as already connected and skips setup; Disconnect sets it
        /// back to null so that the next add advises again.
        /// </summary>
        private UCOMIConnectionPoint ConnectionPoint;
        /// <summary>
        /// The one sink shared by all nine events: it holds their delegate fields and the cookie
        /// from Advise that Unadvise needs later.
        /// </summary>
        private CodeLib.ADODB.ConnectionEvents_SinkHelper EventSinkHelper;
        /// <summary>
        /// Counts handlers added across all events since the last Connect, not per event; two
        /// InfoMessage handlers plus one WillExecute handler give 3.
        /// </summary>
        private int ConnectionCount;

        /// <summary>
        /// The argument is cast to the connection point container interface, and an object without
        /// it throws InvalidCastException here. Nothing is advised yet; that waits for the first
        /// add.
        /// </summary>
        private ConnectionEvents_EventProvider(
            object CPContainer)
        {
            ConnectionPointContainer = (UCOMIConnectionPointContainer)CPContainer;
        }

        /// <summary>
        /// Runs only for an instance that was never disposed, since Dispose suppresses it; it still
        /// unadvises the sink so the COM source is told to stop calling it.
        /// </summary>
        ~ConnectionEvents_EventProvider()
        {
            Disconnect();
            ConnectionPointContainer = null;
        }

        // explicit dispose
        void IDisposable.Dispose()
        {
            // Unadvises while the container is still set, then drops the container reference.
            Disconnect();
            ConnectionPointContainer = null;
            // Disconnect has already done the finalizer's work, so the finalizer is suppressed
            // rather than run a second time.
            GC.SuppressFinalize(this);
        }

        private void Connect()
        {
            // Only the first add after construction, or after a full disconnect, does the setup;
            // later adds reuse the sink that is already advised.
            if (ConnectionPoint == null)
            {
                // The counter restarts at zero together with the new sink, because the handlers of
                // any earlier sink went away with it.
                ConnectionCount = 0;

                // convert GUid to System.Guid
                Guid tGUID = new Guid("00000400-0000-0010-8000-00AA006D2EA4");

                // find iid connection point
                ConnectionPointContainer.FindConnectionPoint(ref tGUID, out ConnectionPoint);

                // build sink
                EventSinkHelper = new CodeLib.ADODB.ConnectionEvents_SinkHelper();

                // hook up the sink
                ConnectionPoint.Advise(EventSinkHelper, out EventSinkHelper.Cookie);
            }
        }

        /// <summary>
        /// Called from the finalizer, from Dispose and from CheckDisconnect; CheckDisconnect
        /// already holds the monitor, and Monitor is re-entrant, so entering again here does not
        /// block.
        /// </summary>
        private void Disconnect()
        {
            // Same lock as the event accessors, so an add cannot run Connect while the sink is
            // being torn down.
            Monitor.Enter(this);

            try
            {
                // unhook sink
                if (EventSinkHelper != null)
                    ConnectionPoint.Unadvise(EventSinkHelper.Cookie);

                // Clearing both fields, even when no sink existed, leaves exactly the state
                // Connect checks before advising again.
                ConnectionPoint = null;
                EventSinkHelper = null;
            }
            catch
            {
            }

            // Reached after the catch as well, so an exception from Unadvise still releases the
            // monitor.
            Monitor.Exit(this);
        }

        /// <summary>
        /// Callers hold the lock on this. Every removal that takes a handler off counts down by one, whichever event it
        /// belongs to.
        /// </summary>
        private void CheckDisconnect()
        {
            // Worked example: at count 1 a removal makes it 0 and Disconnect runs; the next add
            // then goes through Connect, restarts the count at 0 and leaves it at 1.
            --ConnectionCount;
            // no connections?  disconnect the sink
            if (ConnectionCount <= 0)
                Disconnect();
        }

        /// <summary>
        /// Explicit implementation, so callers reach this event only through the event interface;
        /// the handlers live in the sink, not in this class.
        /// </summary>
        event CodeLib.ADODB.ConnectionEvents_InfoMessageEventHandler CodeLib.ADODB.ConnectionEvents_Event.InfoMessage
        {
            add
            {
                Monitor.Enter(this);

                try
                {
                    // Connect has to come first, because EventSinkHelper is null until the first
                    // Connect.
                    Connect();
                    EventSinkHelper.InfoMessageDelegate += value;
                    // Incremented only after the combine; if Connect or the combine throws, the
                    // catch skips this line and the count stays as it was.
                    ++ConnectionCount;
                }
                catch
                {
                }

                Monitor.Exit(this);
            }

            remove
            {
                // With no sink there is nothing to remove from, so the removal returns without
                // locking or counting.
                if (EventSinkHelper != null)
                {
                    Monitor.Enter(this);

                    try
                    {
                        // Snapshot of the invocation list before removal; delegates are immutable,
                        // so a removal that takes effect produces a new reference.
                        object before = EventSinkHelper.InfoMessageEvent;
                        EventSinkHelper.InfoMessageDelegate -= value;
                        // Delegate removal returns the same list when the handler was not
                        // registered. With A and B registered, removing C keeps the list and the
                        // count; removing A yields a new list holding B and calls CheckDisconnect.
                        if (!ReferenceEquals(before, EventSinkHelper.InfoMessageEvent))
                            CheckDisconnect();
                    }
                    catch
                    {
                    }

                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Same add and remove pattern as InfoMessage, applied to the sink's BeginTransComplete
        /// delegate; the counter it moves is the shared one.
        /// </summary>
        event CodeLib.ADODB.ConnectionEvents_BeginTransCompleteEventHandler CodeLib.ADODB.ConnectionEvents_Event.BeginTransComplete
        {
            add
            {
                Monitor.Enter(this);

                try
                {
                    Connect();
                    // Combining goes through the sink's synchronized event accessor, which also
                    // locks the sink instance.
                    EventSinkHelper.BeginTransCompleteDelegate += value;
                    ++ConnectionCount;
                }
                catch
                {
                }

                Monitor.Exit(this);
            }

            remove
            {
                if (EventSinkHelper != null)
                {
                    Monitor.Enter(this);

                    try
                    {
                        // Reads the sink's internal field directly, because the event accessor
                        // gives no way to tell whether anything was removed.
                        object before = EventSinkHelper.BeginTransCompleteEvent;
                        EventSinkHelper.BeginTransCompleteDelegate -= value;
                        if (!ReferenceEquals(before, EventSinkHelper.BeginTransCompleteEvent))
                            CheckDisconnect();
                    }
                    catch
                    {
                    }

                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Commit completion events go through the same shared sink and counter as every other
        /// event here.
        /// </summary>
        event CodeLib.ADODB.ConnectionEvents_CommitTransCompleteEventHandler CodeLib.ADODB.ConnectionEvents_Event.CommitTransComplete
        {
            add
            {
                Monitor.Enter(this);

                try
                {
                    Connect();
                    EventSinkHelper.CommitTransCompleteDelegate += value;
                    ++ConnectionCount;
                }
                catch
                {
                }

                Monitor.Exit(this);
            }

            remove
            {
                if (EventSinkHelper != null)
                {
                    Monitor.Enter(this);

                    try
                    {
                        object before = EventSinkHelper.CommitTransCompleteEvent;
                        // Removing the same handler twice changes the list only the first time, so
                        // only that first removal lowers the count.
                        EventSinkHelper.CommitTransCompleteDelegate -= value;
                        if (!ReferenceEquals(before, EventSinkHelper.CommitTransCompleteEvent))
                            CheckDisconnect();
                    }
                    catch
                    {
                    }

                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Rollback completion events use the same pattern over the sink's RollbackTransComplete
        /// delegate.
        /// </summary>
        event CodeLib.ADODB.ConnectionEvents_RollbackTransCompleteEventHandler CodeLib.ADODB.ConnectionEvents_Event.RollbackTransComplete
        {
            add
            {
                Monitor.Enter(this);

                try
                {
                    Connect();
                    // The sink's field now holds this handler; once the connection point calls the
                    // sink's RollbackTransComplete method, it is invoked from there.
                    EventSinkHelper.RollbackTransCompleteDelegate += value;
                    ++ConnectionCount;
                }
                catch
                {
                }

                Monitor.Exit(this);
            }

            remove
            {
                if (EventSinkHelper != null)
                {
                    Monitor.Enter(this);

                    try
                    {
                        object before = EventSinkHelper.RollbackTransCompleteEvent;
                        EventSinkHelper.RollbackTransCompleteDelegate -= value;
                        if (!ReferenceEquals(before, EventSinkHelper.RollbackTransCompleteEvent))
                            CheckDisconnect();
                    }
                    catch
                    {
                    }

                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// WillExecute handlers are reached through the same sink; the sink passes them the ref
        /// arguments from the COM call.
        /// </summary>
        event CodeLib.ADODB.ConnectionEvents_WillExecuteEventHandler CodeLib.ADODB.ConnectionEvents_Event.WillExecute
        {
            add
            {
                Monitor.Enter(this);

                try
                {
                    Connect();
                    EventSinkHelper.WillExecuteDelegate += value;
                    ++ConnectionCount;
                }
                catch
                {
                }

                Monitor.Exit(this);
            }

            remove
            {
                if (EventSinkHelper != null)
                {
                    Monitor.Enter(this);

                    try
                    {
                        object before = EventSinkHelper.WillExecuteEvent;
                        EventSinkHelper.WillExecuteDelegate -= value;
                        // Removing the last WillExecute handler while other events still have
                        // handlers leaves the count above zero. The sink stays advised with a null
                        // field, and its null check turns that event into a no-op.
                        if (!ReferenceEquals(before, EventSinkHelper.WillExecuteEvent))
                            CheckDisconnect();
                    }
                    catch
                    {
                    }

                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// ExecuteComplete follows the same add and remove pattern.
        /// </summary>
        event CodeLib.ADODB.ConnectionEvents_ExecuteCompleteEventHandler CodeLib.ADODB.ConnectionEvents_Event.ExecuteComplete
        {
            add
            {
                Monitor.Enter(this);

                try
                {
                    Connect();
                    EventSinkHelper.ExecuteCompleteDelegate += value;
                    ++ConnectionCount;
                }
                catch
                {
                }

                Monitor.Exit(this);
            }

            remove
            {
                if (EventSinkHelper != null)
                {
                    Monitor.Enter(this);

                    try
                    {
                        object before = EventSinkHelper.ExecuteCompleteEvent;
                        EventSinkHelper.ExecuteCompleteDelegate -= value;
                        // A handler added twice is in the list twice; each removal takes one
                        // occurrence off and changes the reference, so both removals lower the
                        // count.
                        if (!ReferenceEquals(before, EventSinkHelper.ExecuteCompleteEvent))
                            CheckDisconnect();
                    }
                    catch
                    {
                    }

                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// WillConnect uses the same pattern over the sink's WillConnect delegate.
        /// </summary>
        event CodeLib.ADODB.ConnectionEvents_WillConnectEventHandler CodeLib.ADODB.ConnectionEvents_Event.WillConnect
        {
            add
            {
                Monitor.Enter(this);

                try
                {
                    Connect();
                    EventSinkHelper.WillConnectDelegate += value;
                    // Counted per add, so the same handler added to two events counts 2.
                    ++ConnectionCount;
                }
                catch
                {
                }

                Monitor.Exit(this);
            }

            remove
            {
                if (EventSinkHelper != null)
                {
                    Monitor.Enter(this);

                    try
                    {
                        object before = EventSinkHelper.WillConnectEvent;
                        EventSinkHelper.WillConnectDelegate -= value;
                        if (!ReferenceEquals(before, EventSinkHelper.WillConnectEvent))
                            CheckDisconnect();
                    }
                    catch
                    {
                    }

                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// ConnectComplete uses the same pattern over the sink's ConnectComplete delegate.
        /// </summary>
        event CodeLib.ADODB.ConnectionEvents_ConnectCompleteEventHandler CodeLib.ADODB.ConnectionEvents_Event.ConnectComplete
        {
            add
            {
                Monitor.Enter(this);

                try
                {
                    Connect();
                    EventSinkHelper.ConnectCompleteDelegate += value;
                    ++ConnectionCount;
                }
                catch
                {
                }

                Monitor.Exit(this);
            }

            remove
            {
                if (EventSinkHelper != null)
                {
                    Monitor.Enter(this);

                    try
                    {
                        object before = EventSinkHelper.ConnectCompleteEvent;
                        EventSinkHelper.ConnectCompleteDelegate -= value;
                        if (!ReferenceEquals(before, EventSinkHelper.ConnectCompleteEvent))
                            CheckDisconnect();
                    }
                    catch
                    {
                    }

                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// This event is distinct from the private Disconnect method; inside this class a call
        /// written Disconnect() refers to the method.
        /// </summary>
        event CodeLib.ADODB.ConnectionEvents_DisconnectEventHandler CodeLib.ADODB.ConnectionEvents_Event.Disconnect
        {
            add
            {
                Monitor.Enter(this);

                try
                {
                    Connect();
                    // Adds to the sink's DisconnectDelegate event, which stores the handler in the
                    // sink's DisconnectEvent field.
                    EventSinkHelper.DisconnectDelegate += value;
                    ++ConnectionCount;
                }
                catch
                {
                }

                Monitor.Exit(this);
            }

            remove
            {
                if (EventSinkHelper != null)
                {
                    Monitor.Enter(this);

                    try
                    {
                        object before = EventSinkHelper.DisconnectEvent;
                        EventSinkHelper.DisconnectDelegate -= value;
                        // When this drops the count to zero, CheckDisconnect calls the private
                        // Disconnect method and the sink is unadvised.
                        if (!ReferenceEquals(before, EventSinkHelper.DisconnectEvent))
                            CheckDisconnect();
                    }
                    catch
                    {
                    }

                    Monitor.Exit(this);
                }
            }
        }
    }
    #pragma warning restore 1591
}
