/*
 * Turns callbacks from a COM object's outgoing event interfaces into calls on .NET delegates. Each
 * event provider asks the container passed to its constructor for one connection point, then, for
 * every handler added, creates a fresh sink helper, registers it with Advise and keeps it in a
 * list along with its cookie. When a callback arrives, the helper holding that event's delegate
 * forwards the arguments and returns the handler's result, or a default when it has none. Removing
 * a handler unregisters its helper, and removing the last one releases the connection point so
 * that the next add looks it up again.
 */
namespace Viewpoint
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.InteropServices;
    using System.Security;
    using System.Collections;


    /// <summary>
    /// CLASS: IDispPartitionManagerEvents_SinkHelper
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class IDispPartitionManagerEvents_SinkHelper : IDispPartitionManagerEvents
    {
        /// <summary>
        /// One delegate field per callback of the sink interface. The provider sets only one of
        /// them on each helper, so a null field means this helper was not registered for that
        /// event.
        /// </summary>
        public Viewpoint.IDispPartitionManagerEvents_connectionStatusEventHandler 
            m_connectionStatusDelegate = null;

        public Viewpoint.IDispPartitionManagerEvents_KeyboardStatusEventHandler 
            m_KeyboardStatusDelegate = null;

        public Viewpoint.IDispPartitionManagerEvents_TransmitEventHandler 
            m_TransmitDelegate = null;

        public Viewpoint.IDispPartitionManagerEvents_ReceiveEventHandler 
            m_ReceiveDelegate = null;

        public Viewpoint.IDispPartitionManagerEvents_USMStatusEventHandler 
            m_USMStatusDelegate = null;

        public Viewpoint.IDispPartitionManagerEvents_PreTransmitEventHandler 
            m_PreTransmitDelegate = null;

        public Viewpoint.IDispPartitionManagerEvents_PreResponseEventHandler 
            m_PreResponseDelegate = null;

        /// <summary>
        /// Cookie returned by IConnectionPoint.Advise when this helper was registered; the provider
        /// passes it to Unadvise to disconnect exactly this helper.
        /// </summary>
        public int m_dwCookie = 0;

        /// <summary>
        /// Forwards the status value to the stored handler. When no handler is set, which is the
        /// case for helpers added for other events, the call does nothing.
        /// </summary>
        public void connectionStatus(System.Int32 a)
        {
            if (m_connectionStatusDelegate != null)
            {
                m_connectionStatusDelegate(a);
            }
        }

        public void KeyboardStatus(System.Int32 a)
        {
            if (m_KeyboardStatusDelegate != null)
            {
                m_KeyboardStatusDelegate(a);
            }
        }

        /// <summary>
        /// The string argument is handed to the handler as received; the helper does not inspect or
        /// change it.
        /// </summary>
        public void Transmit(System.String a)
        {
            if (m_TransmitDelegate != null)
            {
                m_TransmitDelegate(a);
            }
        }

        public void Receive(System.String a)
        {
            if (m_ReceiveDelegate != null)
            {
                m_ReceiveDelegate(a);
            }
        }

        public void USMStatus(System.Int32 a)
        {
            if (m_USMStatusDelegate != null)
            {
                m_USMStatusDelegate(a);
            }
        }

        /// <summary>
        /// Returns whatever string the handler returns. Helpers without a handler answer null, so
        /// every advised helper not registered for PreTransmit still returns null to the source
        /// when it raises this callback.
        /// </summary>
        public System.String PreTransmit(System.String a)
        {
            if (m_PreTransmitDelegate != null)
            {
                // The cast fixes the return type to String; it performs no conversion of the
                // handler's result.
                return (System.String)m_PreTransmitDelegate(a);
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Same as PreTransmit: handler result when set, otherwise null.
        /// </summary>
        public System.String PreResponse(System.String a)
        {
            if (m_PreResponseDelegate != null)
            {
                return (System.String)m_PreResponseDelegate(a);
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Internal, so only code in this assembly such as the event provider can create helpers.
        /// It starts with no cookie and no handlers; the provider fills in both after Advise
        /// succeeds.
        /// </summary>
        internal IDispPartitionManagerEvents_SinkHelper()
        {
            m_dwCookie = 0;

            m_connectionStatusDelegate = null;
            m_KeyboardStatusDelegate = null;
            m_TransmitDelegate = null;
            m_ReceiveDelegate = null;
            m_USMStatusDelegate = null;
            m_PreTransmitDelegate = null;
            m_PreResponseDelegate = null;
        }
    }


    /// <summary>
    /// CLASS: IDispPartitionManagerEvents_EventProvider
    /// </summary>
    [SuppressMessage("Microsoft.MaintainabilityRules", "CA1812")]
    sealed partial class IDispPartitionManagerEvents_EventProvider :
        IDispPartitionManagerEvents_Event, IDisposable
    {
        /// <summary>
        /// COM object that was handed to the constructor, kept so that Init can look up the
        /// connection point again after an earlier one was released.
        /// </summary>
        System.Runtime.InteropServices.ComTypes.IConnectionPointContainer
            m_ConnectionPointContainer;

        /// <summary>
        /// Sink helpers advised so far, one per handler added. It is null before the first add and
        /// again after the last handler is removed, and it is non-null exactly while
        /// m_ConnectionPoint is.
        /// </summary>
        System.Collections.ArrayList m_aEventSinkHelpers;

        /// <summary>
        /// Connection point for the event interface. Add methods treat null as "not initialized"
        /// and call Init.
        /// </summary>
        System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// Looks up the connection point for the event interface and starts an empty helper list.
        /// It runs only from an add method while the lock is held.
        /// </summary>
        void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint a_ConnectionPoint = null;
            // The 16 bytes form the interface ID of the outgoing event interface whose connection
            // point is requested; they must stay as they are for the lookup to match.
            Guid guid = new Guid(new Byte[] { 179, 7, 55, 103, 48, 150, 241, 75, 165, 227, 66,
                     188, 183, 200, 103, 51 });

            // FindConnectionPoint returns the connection point through the out parameter; a COM
            // failure here surfaces as an exception and the add is abandoned before any helper is
            // created.
            m_ConnectionPointContainer.FindConnectionPoint(ref guid, out a_ConnectionPoint);
            m_ConnectionPoint = a_ConnectionPoint;

            // A new list is made on every Init, so helpers from before a full release never mix
            // with new ones.
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        /// <summary>
        /// Adds a handler by advising a new helper of its own. Adding the same handler twice
        /// advises two helpers, and each call to the handler then happens once per registration.
        /// </summary>
        public void add_connectionStatus(Viewpoint.
            IDispPartitionManagerEvents_connectionStatusEventHandler handler)
        {
            // The lock makes add and remove calls on one provider run one at a time, so Init, the
            // list and the connection point stay consistent.
            lock (this)
            {
                // First add, or first add after the last handler was removed: fetch the connection
                // point again.
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                Viewpoint.IDispPartitionManagerEvents_SinkHelper eventSink_Helper =
                    new Viewpoint.IDispPartitionManagerEvents_SinkHelper();

                int cookie = 0;
                // Advise runs before the helper is stored; if it throws, nothing is added to the
                // list. A callback arriving before the next two lines finds a null delegate and is
                // dropped.
                m_ConnectionPoint.Advise(eventSink_Helper, out cookie);
                eventSink_Helper.m_dwCookie = cookie;
                eventSink_Helper.m_connectionStatusDelegate = handler;
                // The list keeps the helper reachable and remembers its cookie for removal.
                m_aEventSinkHelpers.Add(eventSink_Helper);
            }
        }

        /// <summary>
        /// Removes one registration of the handler: finds the first helper whose delegate equals
        /// it, disconnects that helper and, if it was the only one left, releases the connection
        /// point.
        /// </summary>
        public void remove_connectionStatus(Viewpoint.IDispPartitionManagerEvents_connectionStatusEventHandler handler)
        {
            lock (this)
            {
                // Nothing has been added, or everything was already removed, so there is nothing
                // to disconnect.
                if (m_aEventSinkHelpers == null)
                    return;

                // The count taken before removal decides whether this helper is the last one: a
                // count of 1 means the list becomes empty.
                int count = m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    Viewpoint.IDispPartitionManagerEvents_SinkHelper eventSink_Helper =
                        (Viewpoint.IDispPartitionManagerEvents_SinkHelper)m_aEventSinkHelpers[i];

                    // Delegate.Equals matches a delegate with the same target and method, so a new
                    // delegate built from the same method and object still removes the handler.
                    // The null check skips helpers serving other events.
                    if (eventSink_Helper.m_connectionStatusDelegate != null &&
                        eventSink_Helper.m_connectionStatusDelegate.Equals(handler))
                    {
                        // Example: handlers A then B give helpers [hA, hB]; removing A sees count
                        // 2, drops hA and unadvises its cookie, leaving the connection point open
                        // for hB.
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(eventSink_Helper.m_dwCookie);
                        // Continuing the example: removing B now sees count 1, so after Unadvise
                        // the connection point is released and both fields return to null, as
                        // before the first add.
                        if (count <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.
                                ReleaseComObject(m_ConnectionPoint);

                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        // Only the first match is removed, and stopping also keeps the loop from
                        // reading past the shortened list. A handler added twice needs two
                        // removes.
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Same add pattern as connectionStatus, storing the handler in the keyboard status slot of
        /// its own helper.
        /// </summary>
        public void add_KeyboardStatus(Viewpoint.IDispPartitionManagerEvents_KeyboardStatusEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                Viewpoint.IDispPartitionManagerEvents_SinkHelper eventSink_Helper =
                    new Viewpoint.IDispPartitionManagerEvents_SinkHelper();

                int cookie = 0;
                m_ConnectionPoint.Advise(eventSink_Helper, out cookie);
                eventSink_Helper.m_dwCookie = cookie;
                eventSink_Helper.m_KeyboardStatusDelegate = handler;
                m_aEventSinkHelpers.Add(eventSink_Helper);
            }
        }

        /// <summary>
        /// Same remove pattern as connectionStatus, matching on the keyboard status slot; an
        /// unknown handler leaves everything unchanged.
        /// </summary>
        public void remove_KeyboardStatus(Viewpoint.IDispPartitionManagerEvents_KeyboardStatusEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null)
                    return;

                int count = m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    Viewpoint.IDispPartitionManagerEvents_SinkHelper eventSink_Helper =
                        (Viewpoint.IDispPartitionManagerEvents_SinkHelper)m_aEventSinkHelpers[i];

                    if (eventSink_Helper.m_KeyboardStatusDelegate != null &&
                        eventSink_Helper.m_KeyboardStatusDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(eventSink_Helper.m_dwCookie);
                        if (count <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.
                                ReleaseComObject(m_ConnectionPoint);

                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Same add pattern, for Transmit handlers.
        /// </summary>
        public void add_Transmit(Viewpoint.IDispPartitionManagerEvents_TransmitEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                Viewpoint.IDispPartitionManagerEvents_SinkHelper eventSink_Helper =
                    new Viewpoint.IDispPartitionManagerEvents_SinkHelper();

                int cookie = 0;
                m_ConnectionPoint.Advise(eventSink_Helper, out cookie);
                eventSink_Helper.m_dwCookie = cookie;
                eventSink_Helper.m_TransmitDelegate = handler;
                m_aEventSinkHelpers.Add(eventSink_Helper);
            }
        }

        /// <summary>
        /// Same remove pattern, matching on the Transmit slot.
        /// </summary>
        public void remove_Transmit(Viewpoint.IDispPartitionManagerEvents_TransmitEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null)
                    return;

                int count = m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    Viewpoint.IDispPartitionManagerEvents_SinkHelper eventSink_Helper =
                        (Viewpoint.IDispPartitionManagerEvents_SinkHelper)m_aEventSinkHelpers[i];

                    if (eventSink_Helper.m_TransmitDelegate != null &&
                        eventSink_Helper.m_TransmitDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(eventSink_Helper.m_dwCookie);
                        if (count <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.
                                ReleaseComObject(m_ConnectionPoint);

                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Same add pattern, for Receive handlers.
        /// </summary>
        public void add_Receive(Viewpoint.IDispPartitionManagerEvents_ReceiveEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                Viewpoint.IDispPartitionManagerEvents_SinkHelper eventSink_Helper =
                    new Viewpoint.IDispPartitionManagerEvents_SinkHelper();

                int cookie = 0;
                m_ConnectionPoint.Advise(eventSink_Helper, out cookie);
                eventSink_Helper.m_dwCookie = cookie;
                eventSink_Helper.m_ReceiveDelegate = handler;
                m_aEventSinkHelpers.Add(eventSink_Helper);
            }
        }

        /// <summary>
        /// Same remove pattern, matching on the Receive slot.
        /// </summary>
        public void remove_Receive(Viewpoint.IDispPartitionManagerEvents_ReceiveEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null)
                    return;

                int count = m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    Viewpoint.IDispPartitionManagerEvents_SinkHelper eventSink_Helper =
                        (Viewpoint.IDispPartitionManagerEvents_SinkHelper)m_aEventSinkHelpers[i];

                    if (eventSink_Helper.m_ReceiveDelegate != null &&
                        eventSink_Helper.m_ReceiveDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(eventSink_Helper.m_dwCookie);
                        if (count <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.
                                ReleaseComObject(m_ConnectionPoint);

                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Same add pattern, for USM status handlers.
        /// </summary>
        public void add_USMStatus(Viewpoint.IDispPartitionManagerEvents_USMStatusEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                Viewpoint.IDispPartitionManagerEvents_SinkHelper eventSink_Helper =
                    new Viewpoint.IDispPartitionManagerEvents_SinkHelper();

                int cookie = 0;
                m_ConnectionPoint.Advise(eventSink_Helper, out cookie);
                eventSink_Helper.m_dwCookie = cookie;
                eventSink_Helper.m_USMStatusDelegate = handler;
                m_aEventSinkHelpers.Add(eventSink_Helper);
            }
        }

        /// <summary>
        /// Same remove pattern, matching on the USM status slot.
        /// </summary>
        public void remove_USMStatus(Viewpoint.IDispPartitionManagerEvents_USMStatusEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null)
                    return;

                int count = m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    Viewpoint.IDispPartitionManagerEvents_SinkHelper eventSink_Helper =
                        (Viewpoint.IDispPartitionManagerEvents_SinkHelper)m_aEventSinkHelpers[i];

                    if (eventSink_Helper.m_USMStatusDelegate != null &&
                        eventSink_Helper.m_USMStatusDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(eventSink_Helper.m_dwCookie);
                        if (count <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.
                                ReleaseComObject(m_ConnectionPoint);

                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Same add pattern, for PreTransmit handlers, whose string result the helper returns to
        /// the source.
        /// </summary>
        public void add_PreTransmit(Viewpoint.IDispPartitionManagerEvents_PreTransmitEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                Viewpoint.IDispPartitionManagerEvents_SinkHelper eventSink_Helper =
                    new Viewpoint.IDispPartitionManagerEvents_SinkHelper();

                int cookie = 0;
                m_ConnectionPoint.Advise(eventSink_Helper, out cookie);
                eventSink_Helper.m_dwCookie = cookie;
                eventSink_Helper.m_PreTransmitDelegate = handler;
                m_aEventSinkHelpers.Add(eventSink_Helper);
            }
        }

        /// <summary>
        /// Same remove pattern, matching on the PreTransmit slot.
        /// </summary>
        public void remove_PreTransmit(Viewpoint.IDispPartitionManagerEvents_PreTransmitEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null)
                    return;

                int count = m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    Viewpoint.IDispPartitionManagerEvents_SinkHelper eventSink_Helper =
                        (Viewpoint.IDispPartitionManagerEvents_SinkHelper)m_aEventSinkHelpers[i];

                    if (eventSink_Helper.m_PreTransmitDelegate != null &&
                        eventSink_Helper.m_PreTransmitDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(eventSink_Helper.m_dwCookie);
                        if (count <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.
                                ReleaseComObject(m_ConnectionPoint);

                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Same add pattern, for PreResponse handlers.
        /// </summary>
        public void add_PreResponse(Viewpoint.IDispPartitionManagerEvents_PreResponseEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                Viewpoint.IDispPartitionManagerEvents_SinkHelper eventSink_Helper =
                    new Viewpoint.IDispPartitionManagerEvents_SinkHelper();

                int cookie = 0;
                m_ConnectionPoint.Advise(eventSink_Helper, out cookie);
                eventSink_Helper.m_dwCookie = cookie;
                eventSink_Helper.m_PreResponseDelegate = handler;
                m_aEventSinkHelpers.Add(eventSink_Helper);
            }
        }

        /// <summary>
        /// Same remove pattern, matching on the PreResponse slot.
        /// </summary>
        public void remove_PreResponse(Viewpoint.IDispPartitionManagerEvents_PreResponseEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null)
                    return;

                int count = m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    Viewpoint.IDispPartitionManagerEvents_SinkHelper eventSink_Helper =
                        (Viewpoint.IDispPartitionManagerEvents_SinkHelper)m_aEventSinkHelpers[i];

                    if (eventSink_Helper.m_PreResponseDelegate != null &&
                        eventSink_Helper.m_PreResponseDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(eventSink_Helper.m_dwCookie);
                        if (count <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.
                                ReleaseComObject(m_ConnectionPoint);

                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Only stores the container; no COM call is made until the first handler is added. The
        /// cast throws InvalidCastException for an object that is not a connection point container.
        /// </summary>
        public IDispPartitionManagerEvents_EventProvider(Object container)
        {
            m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)container;
        }

        /// <summary>
        /// Runs the finalization logic right away, then tells the runtime not to finalize this
        /// object again.
        /// </summary>
        public void Dispose()
        {
            // Object.Finalize is protected, so it is reached through reflection with the NonPublic
            // and Instance flags and invoked on this instance.
            typeof(Object).GetMethod("Finalize", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(this, null);
            // After the explicit call, SuppressFinalize keeps the garbage collector from calling
            // Finalize a second time.
            GC.SuppressFinalize(this);
        }
    }


    /// <summary>
    /// CLASS: _IViewpointSrv3Events_SinkHelper
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class _IViewpointSrv3Events_SinkHelper : _IViewpointSrv3Events
    {
        /// <summary>
        /// Handler for the unsolicited message callback; null until the provider stores a handler
        /// after Advise.
        /// </summary>
        public Viewpoint._IViewpointSrv3Events_OnSendUnsolicitedMessageEventEventHandler m_OnSendUnsolicitedMessageEventDelegate = null;

        /// <summary>
        /// Advise cookie, used by the provider to unadvise this helper.
        /// </summary>
        public int m_dwCookie = 0;

        /// <summary>
        /// Passes the message string to the handler, or ignores the callback when none is set.
        /// </summary>
        public void OnSendUnsolicitedMessageEvent(System.String a)
        {
            if (m_OnSendUnsolicitedMessageEventDelegate != null)
            {
                m_OnSendUnsolicitedMessageEventDelegate(a);
            }
        }

        /// <summary>
        /// Internal constructor; the provider creates one helper per handler added.
        /// </summary>
        internal _IViewpointSrv3Events_SinkHelper()
        {
            m_dwCookie = 0;

            m_OnSendUnsolicitedMessageEventDelegate = null;
        }
    }


    /// <summary>
    /// CLASS: _IViewpointSrv3Events_EventProvider
    /// </summary>
    [SuppressMessage("Microsoft.MaintainabilityRules", "CA1812")]
    sealed partial class _IViewpointSrv3Events_EventProvider :
        _IViewpointSrv3Events_Event, IDisposable
    {
        /// <summary>
        /// Container kept for repeated connection point lookups, as in the partition manager
        /// provider.
        /// </summary>
        System.Runtime.InteropServices.ComTypes.IConnectionPointContainer
            m_ConnectionPointContainer;

        /// <summary>
        /// One helper per handler added; null before the first add and after the last removal.
        /// </summary>
        System.Collections.ArrayList m_aEventSinkHelpers;

        /// <summary>
        /// Non-null only between the first add and the removal of the last handler.
        /// </summary>
        System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// Same lazy lookup as the partition manager provider, for this event interface.
        /// </summary>
        void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint a_ConnectionPoint = null;
            // Interface ID of this provider's event interface, passed as is to the lookup.
            Guid guid = new Guid(new Byte[] { 64, 175, 180, 119, 162, 251, 16, 69, 131, 203, 226,
                     45, 255, 189, 174, 186 });

            m_ConnectionPointContainer.FindConnectionPoint(ref guid, out a_ConnectionPoint);
            m_ConnectionPoint = a_ConnectionPoint;

            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        /// <summary>
        /// Advises a new helper for this handler; every registration, duplicates included, gets its
        /// own cookie.
        /// </summary>
        public void add_OnSendUnsolicitedMessageEvent(Viewpoint.
            _IViewpointSrv3Events_OnSendUnsolicitedMessageEventEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                Viewpoint._IViewpointSrv3Events_SinkHelper eventSink_Helper =
                    new Viewpoint._IViewpointSrv3Events_SinkHelper();

                int cookie = 0;
                m_ConnectionPoint.Advise(eventSink_Helper, out cookie);
                eventSink_Helper.m_dwCookie = cookie;
                eventSink_Helper.m_OnSendUnsolicitedMessageEventDelegate = handler;
                m_aEventSinkHelpers.Add(eventSink_Helper);
            }
        }

        /// <summary>
        /// Unadvises the first helper whose handler equals the given one; removing the last helper
        /// releases the connection point.
        /// </summary>
        public void remove_OnSendUnsolicitedMessageEvent(Viewpoint._IViewpointSrv3Events_OnSendUnsolicitedMessageEventEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null)
                    return;

                int count = m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    Viewpoint._IViewpointSrv3Events_SinkHelper eventSink_Helper =
                        (Viewpoint._IViewpointSrv3Events_SinkHelper)m_aEventSinkHelpers[i];

                    if (eventSink_Helper.m_OnSendUnsolicitedMessageEventDelegate != null &&
                        eventSink_Helper.m_OnSendUnsolicitedMessageEventDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(eventSink_Helper.m_dwCookie);
                        // Count taken before RemoveAt, so 1 means the list is now empty.
                        if (count <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.
                                ReleaseComObject(m_ConnectionPoint);

                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Stores the container; no connection is made until a handler is added.
        /// </summary>
        public _IViewpointSrv3Events_EventProvider(Object container)
        {
            m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)container;
        }

        /// <summary>
        /// Same disposal as the other providers: explicit Finalize call through reflection, then
        /// suppression.
        /// </summary>
        public void Dispose()
        {
            typeof(Object).GetMethod("Finalize", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(this, null);
            GC.SuppressFinalize(this);
        }
    }


    /// <summary>
    /// CLASS: _IViewpointSrv2Events_SinkHelper
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class _IViewpointSrv2Events_SinkHelper : _IViewpointSrv2Events
    {
        /// <summary>
        /// Handler for the validate callback, whose integer result goes back to the source.
        /// </summary>
        public Viewpoint._IViewpointSrv2Events_OnVPValidateEventEventHandler m_OnVPValidateEventDelegate = null;

        /// <summary>
        /// Handler for the script validate callback, whose Boolean result goes back to the source.
        /// </summary>
        public Viewpoint._IViewpointSrv2Events_OnVPValidateScriptEventEventHandler m_OnVPValidateScriptEventDelegate = null;

        /// <summary>
        /// Cookie from Advise, handed back to Unadvise on removal.
        /// </summary>
        public int m_dwCookie = 0;

        /// <summary>
        /// Returns the handler's integer answer; a helper registered for the other event has no
        /// handler here and answers 0.
        /// </summary>
        public System.Int32 OnVPValidateEvent(System.String a)
        {
            if (m_OnVPValidateEventDelegate != null)
            {
                // The cast only fixes the declared type; the handler's value is returned
                // unchanged.
                return (System.Int32)m_OnVPValidateEventDelegate(a);
            }
            else
            {
                return 0;
            }
        }

        /// <summary>
        /// Returns the handler's Boolean answer, or false when this helper has no script validate
        /// handler.
        /// </summary>
        public System.Boolean OnVPValidateScriptEvent(System.String a)
        {
            if (m_OnVPValidateScriptEventDelegate != null)
            {
                return (System.Boolean)m_OnVPValidateScriptEventDelegate(a);
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Both delegate slots start null; the provider fills exactly one of them.
        /// </summary>
        internal _IViewpointSrv2Events_SinkHelper()
        {
            m_dwCookie = 0;

            m_OnVPValidateEventDelegate = null;
            m_OnVPValidateScriptEventDelegate = null;
        }
    }


    /// <summary>
    /// CLASS: _IViewpointSrv2Events_EventProvider
    /// </summary>
    [SuppressMessage("Microsoft.MaintainabilityRules", "CA1812")]
    sealed partial class _IViewpointSrv2Events_EventProvider :
        _IViewpointSrv2Events_Event, IDisposable
    {
        /// <summary>
        /// Container used to look up this provider's connection point.
        /// </summary>
        System.Runtime.InteropServices.ComTypes.IConnectionPointContainer
            m_ConnectionPointContainer;

        /// <summary>
        /// Advised helpers for both events in one list, each helper carrying one of the two
        /// delegates.
        /// </summary>
        System.Collections.ArrayList m_aEventSinkHelpers;

        System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// Same lazy lookup as the other providers, for this event interface.
        /// </summary>
        void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint a_ConnectionPoint = null;
            // Interface ID of this provider's event interface, passed unchanged to
            // FindConnectionPoint.
            Guid guid = new Guid(new Byte[] { 189, 41, 10, 100, 68, 197, 48, 77, 154, 156, 237,
                     147, 223, 46, 99, 212 });

            m_ConnectionPointContainer.FindConnectionPoint(ref guid, out a_ConnectionPoint);
            m_ConnectionPoint = a_ConnectionPoint;

            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        /// <summary>
        /// Advises a new helper holding only a validate handler.
        /// </summary>
        public void add_OnVPValidateEvent(Viewpoint.
            _IViewpointSrv2Events_OnVPValidateEventEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                Viewpoint._IViewpointSrv2Events_SinkHelper eventSink_Helper =
                    new Viewpoint._IViewpointSrv2Events_SinkHelper();

                int cookie = 0;
                m_ConnectionPoint.Advise(eventSink_Helper, out cookie);
                eventSink_Helper.m_dwCookie = cookie;
                eventSink_Helper.m_OnVPValidateEventDelegate = handler;
                m_aEventSinkHelpers.Add(eventSink_Helper);
            }
        }

        /// <summary>
        /// Scans the shared list for the first helper whose validate slot matches; helpers for the
        /// script event are skipped by the null check.
        /// </summary>
        public void remove_OnVPValidateEvent(Viewpoint._IViewpointSrv2Events_OnVPValidateEventEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null)
                    return;

                int count = m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    Viewpoint._IViewpointSrv2Events_SinkHelper eventSink_Helper =
                        (Viewpoint._IViewpointSrv2Events_SinkHelper)m_aEventSinkHelpers[i];

                    if (eventSink_Helper.m_OnVPValidateEventDelegate != null &&
                        eventSink_Helper.m_OnVPValidateEventDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(eventSink_Helper.m_dwCookie);
                        // Because the list holds helpers of both events, the connection point is
                        // released only when the removed helper was the last of either kind.
                        if (count <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.
                                ReleaseComObject(m_ConnectionPoint);

                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Advises a new helper holding only a script validate handler.
        /// </summary>
        public void add_OnVPValidateScriptEvent(Viewpoint.
            _IViewpointSrv2Events_OnVPValidateScriptEventEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                Viewpoint._IViewpointSrv2Events_SinkHelper eventSink_Helper =
                    new Viewpoint._IViewpointSrv2Events_SinkHelper();

                int cookie = 0;
                m_ConnectionPoint.Advise(eventSink_Helper, out cookie);
                eventSink_Helper.m_dwCookie = cookie;
                eventSink_Helper.m_OnVPValidateScriptEventDelegate = handler;
                m_aEventSinkHelpers.Add(eventSink_Helper);
            }
        }

        /// <summary>
        /// Same removal as for validate handlers, matching on the script validate slot.
        /// </summary>
        public void remove_OnVPValidateScriptEvent(Viewpoint._IViewpointSrv2Events_OnVPValidateScriptEventEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null)
                    return;

                int count = m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    Viewpoint._IViewpointSrv2Events_SinkHelper eventSink_Helper =
                        (Viewpoint._IViewpointSrv2Events_SinkHelper)m_aEventSinkHelpers[i];

                    if (eventSink_Helper.m_OnVPValidateScriptEventDelegate != null &&
                        eventSink_Helper.m_OnVPValidateScriptEventDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(eventSink_Helper.m_dwCookie);
                        // Example: one validate and one script handler give count 2, so removing
                        // either keeps the connection point for the other.
                        if (count <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.
                                ReleaseComObject(m_ConnectionPoint);

                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Stores the container for later lookup; the cast fails for objects without connection
        /// point support.
        /// </summary>
        public _IViewpointSrv2Events_EventProvider(Object container)
        {
            m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)container;
        }

        /// <summary>
        /// Same disposal pattern as the other providers.
        /// </summary>
        public void Dispose()
        {
            typeof(Object).GetMethod("Finalize", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(this, null);
            GC.SuppressFinalize(this);
        }
    }

    /// <summary>
    /// ENUM: FPWindowTypes
    /// </summary>
    public enum FPWindowTypes
    {
        /// <summary>
        /// Members start at 1, so default(FPWindowTypes), which is 0, matches no named member.
        /// </summary>
        FPW_FOCALPOINT = 1,
        FPW_NONFOCALPOINT = 2,
        FPW_TERMINALMDI = 3,
        FPW_FRAME = 4,
    }
}
