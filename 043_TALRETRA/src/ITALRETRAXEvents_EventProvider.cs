/*
 * Bridges .NET event subscriptions to a COM object's connection-point events. The constructor
 * keeps the object as a connection-point container, and nothing connects until the first handler
 * is added, when Init looks up the connection point and starts an empty sink list. Each add, under
 * a lock on the instance, advises a new sink, stores the returned cookie and the handler in it and
 * lists it; each remove unadvises and drops the first listed sink holding an equal handler for
 * that event. When the last sink of any event is removed, the connection point is released and the
 * state resets, so a later add starts over through Init.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Threading;

namespace TALRETRA
{
    internal sealed partial class ITALRETRAXEvents_EventProvider : ITALRETRAXEvents_Event, IDisposable
    {
        /// <summary>
        /// Set by the constructor and kept for the provider's lifetime; Init asks it for the
        /// connection point each time the provider goes from having no sinks to having one.
        /// </summary>
        private IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Holds the live sinks of all events together, in the order they were added; Init sets it
        /// along with m_ConnectionPoint, and the last remove clears it along with that field.
        /// </summary>
        private ArrayList m_aEventSinkHelpers;

        /// <summary>
        /// Null means not connected; add checks it to decide whether Init must run, and the remove
        /// that empties the list releases and clears it.
        /// </summary>
        private IConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// Called from the add accessors with the lock held and m_ConnectionPoint null, so it runs
        /// once per connected period.
        /// </summary>
        private void Init()
        {
            // Find the connection point.
            IConnectionPoint tmpConnectionPoint = null;
            // The 16 bytes go through the Guid(byte[]) constructor, which reads the first three
            // groups in little-endian order; any edit has to follow that layout.
            Guid tmpIID = new Guid(new byte[] { 0x50, 0x1e, 0xcb, 0x60, 0x6d, 0xef, 0x4f, 0x4c, 0xa3, 0x6a, 0x8, 0x60, 0xe1, 0x35, 0x20, 0x59 });
            // If the container has no connection point for this IID, the call throws,
            // m_ConnectionPoint stays null, and the exception leaves the calling add after its
            // finally releases the lock.
            m_ConnectionPointContainer.FindConnectionPoint(ref tmpIID, out tmpConnectionPoint);
            m_ConnectionPoint = tmpConnectionPoint;
            // A new empty list is created each time; when Init runs the previous list is already
            // null, so no listed sink is dropped.
            m_aEventSinkHelpers = new ArrayList();
        }

        #region ITALRETRAXEvents_Event Members

        /// <summary>
        /// Every event below repeats this add and remove pattern and differs only in which sink
        /// field carries the handler, so a change to one accessor usually has to be made in all of
        /// them.
        /// </summary>
        public event ITALRETRAXEvents_OnActivateEventHandler OnActivate
        {
            add
            {
                // Locking on the instance serialises every add and remove of every event here, so
                // Init, Advise and list changes from two threads cannot interleave; outside code
                // that locks the same provider object also waits on this monitor.
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // Advise runs before the delegate is stored and before the sink is listed, so
                    // if it throws, the sink is dropped, nothing is recorded, and the finally
                    // still releases the lock. The cookie is written straight into the sink and is
                    // what remove later passes to Unadvise.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    // The new sink gets just this one delegate field set, so one subscription maps
                    // to one sink and one connection on the source.
                    aEventSinkHelper.m_OnActivateDelegate = value;
                    // Listing happens after Advise succeeded, so each listed sink has a cookie the
                    // source issued; the list is what remove searches and what decides when to
                    // disconnect.
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        // The count is taken before any removal and covers the sinks of all events
                        // together, not just OnActivate ones.
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            // Delegate.Equals compares method and target, so a handler built again
                            // from the same method and object matches even as a different delegate
                            // instance; a null value matches nothing.
                            if (aEventSinkHelper.m_OnActivateDelegate != null && aEventSinkHelper.m_OnActivateDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                // The cookie saved by add identifies this one connection, so other
                                // sinks advised on the same point stay connected.
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                // aCount of 1 means the list held just this sink and is now empty.
                                // Example: with OnActivate and OnClick each subscribed once, the
                                // first removal sees aCount 2 and keeps the point; the second sees
                                // 1 and releases it.
                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    // Nulling both fields returns the provider to its starting
                                    // state, so the next add of any event sees a null point and
                                    // calls Init again, which builds a new list.
                                    m_aEventSinkHelpers = null;
                                }
                                // The break is required: after RemoveAt the list is one shorter
                                // than the stale aCount, so continuing would index past its end on
                                // the last pass.
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// Removing an OnClick handler inspects only each sink's OnClick field, so the same
        /// delegate subscribed to another event here stays connected.
        /// </summary>
        public event ITALRETRAXEvents_OnClickEventHandler OnClick
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // Subscribing the same handler twice advises twice, giving two sinks, two
                    // cookies and two list entries; each later remove takes out one of them, the
                    // earlier first.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnClickDelegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        // Scanning from index 0 is what makes the earliest-added matching sink the
                        // one removed.
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            if (aEventSinkHelper.m_OnClickDelegate != null && aEventSinkHelper.m_OnClickDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    // The finally releases the monitor whether a match was found, none was, or
                    // Unadvise threw.
                    Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// Handlers are kept one per sink, not combined into one multicast delegate; a multicast
        /// delegate passed in becomes a single sink and is matched as a whole on remove.
        /// </summary>
        public event ITALRETRAXEvents_OnCreateEventHandler OnCreate
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // The out argument writes the cookie directly into the new sink's field, so
                    // the cookie stays with the sink it belongs to.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    // Only this field of the new sink is set, which is what lets the remove
                    // accessors of other events skip it.
                    aEventSinkHelper.m_OnCreateDelegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            if (aEventSinkHelper.m_OnCreateDelegate != null && aEventSinkHelper.m_OnCreateDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                // Disconnecting depends on the total across events: with two
                                // OnCreate sinks listed, the first removal keeps the connection
                                // point and the second releases it.
                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// An add while connected reuses m_ConnectionPoint; Init runs again only after a remove has
        /// released it.
        /// </summary>
        public event ITALRETRAXEvents_OnDblClickEventHandler OnDblClick
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // If Advise throws, the new sink never reaches the list and the exception
                    // leaves add after the finally unlocks.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnDblClickDelegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        // Count is read once; that stays correct because the loop stops at the
                        // first match and never reads the list after RemoveAt.
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            // A null value passed to remove makes Equals false for every sink, so
                            // nothing is unadvised.
                            if (aEventSinkHelper.m_OnDblClickDelegate != null && aEventSinkHelper.m_OnDblClickDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// Removing here may be the removal that releases the connection point, if this was the
        /// last sink of any event.
        /// </summary>
        public event ITALRETRAXEvents_OnDestroyEventHandler OnDestroy
        {
            add
            {
                // The monitor is the provider object itself, the one every accessor here locks.
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnDestroyDelegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            // The null check before Equals skips sinks made for other events,
                            // whose OnDestroy field is unset.
                            if (aEventSinkHelper.m_OnDestroyDelegate != null && aEventSinkHelper.m_OnDestroyDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    // Clearing the list reference as well as the point is what
                                    // makes a later remove with nothing subscribed fall through at
                                    // the null check.
                                    m_aEventSinkHelpers = null;
                                }
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        public event ITALRETRAXEvents_OnDeactivateEventHandler OnDeactivate
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // Each Advise gives the source one more sink on this connection point,
                    // independent of the sinks already advised.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnDeactivateDelegate = value;
                    // The list grows by one sink per successful add, whatever the event, so its
                    // Count is the number of live subscriptions across all events.
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        // Iteration is by index over an ArrayList, with each element cast back to
                        // the sink type; every item these accessors put in the list is a sink.
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            if (aEventSinkHelper.m_OnDeactivateDelegate != null && aEventSinkHelper.m_OnDeactivateDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                // Unadvise goes to the same connection point the sink was advised
                                // on, since the point is kept until the list is empty.
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// Add and remove never look at the handler's parameters; they only store and compare the
        /// delegate.
        /// </summary>
        public event ITALRETRAXEvents_OnKeyPressEventHandler OnKeyPress
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // A new sink per subscription keeps cookies and handlers one to one:
                    // unadvising this cookie affects this handler and no other.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnKeyPressDelegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            // Two separately written lambdas with identical bodies are different
                            // delegates and do not match; removal needs the same method and target
                            // that were added.
                            if (aEventSinkHelper.m_OnKeyPressDelegate != null && aEventSinkHelper.m_OnKeyPressDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    // ReleaseComObject drops the runtime wrapper's reference to
                                    // the connection point; the field is cleared next so nothing
                                    // uses the released wrapper.
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        public event ITALRETRAXEvents_OnPaintEventHandler OnPaint
        {
            add
            {
                // Enter comes before the try, so the finally's Exit runs only once the lock is
                // actually held.
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // Init assigned m_ConnectionPoint under this same lock, so this call does not
                    // see a point another thread is halfway through setting up.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnPaintDelegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            // Each OnPaint subscription is its own sink, so removing one OnPaint
                            // handler leaves other OnPaint handlers connected.
                            if (aEventSinkHelper.m_OnPaintDelegate != null && aEventSinkHelper.m_OnPaintDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    // From here until the next add calls Init, m_aEventSinkHelpers
                                    // is null and removes do nothing.
                                    m_aEventSinkHelpers = null;
                                }
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// No per-event collection is kept; which sinks belong to OnConnect is known only from
        /// their OnConnect field.
        /// </summary>
        public event ITALRETRAXEvents_OnConnectEventHandler OnConnect
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // If Init threw, this line is not reached; the provider stays unconnected and
                    // the next add tries Init again.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnConnectDelegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        // With no OnConnect handlers but other sinks listed, the loop runs through
                        // all of them, finds no match and changes nothing.
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            if (aEventSinkHelper.m_OnConnectDelegate != null && aEventSinkHelper.m_OnConnectDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                // Example: three sinks listed, one each for OnConnect, OnRing and
                                // OnPaint; removing the OnConnect handler sees aCount 3 and keeps
                                // the connection, leaving two sinks.
                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        public event ITALRETRAXEvents_OnDisConnectEventHandler OnDisConnect
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // Advise hands the sink object itself to the source, which holds it until the
                    // matching Unadvise with this cookie.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    // The handler is stored even if it is null; remove cannot match such a sink,
                    // since it skips sinks whose field is null.
                    aEventSinkHelper.m_OnDisConnectDelegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            // Equals is called on the stored delegate, not on value, so a null
                            // value causes no exception here.
                            if (aEventSinkHelper.m_OnDisConnectDelegate != null && aEventSinkHelper.m_OnDisConnectDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                // Leaving the loop here keeps the removal to one sink even when
                                // several hold the same handler.
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        public event ITALRETRAXEvents_OnFilePlayEndEventHandler OnFilePlayEnd
        {
            add
            {
                // All accessors share this lock, so an OnFilePlayEnd subscription waits while
                // another thread is inside any other add or remove.
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // The first add after construction runs Init just before this line; later adds
                    // reach it directly while the point is set.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnFilePlayEndDelegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        // aCount covers sinks of every event; with only OnFilePlayEnd subscribers
                        // it equals the number of those subscriptions.
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            if (aEventSinkHelper.m_OnFilePlayEndDelegate != null && aEventSinkHelper.m_OnFilePlayEndDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    // The point is released here just when no sink of any event
                                    // remains, after Unadvise has already been called for this
                                    // last one.
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        public event ITALRETRAXEvents_OnPlayClickEventHandler OnPlayClick
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // Keeping the cookie inside the sink rather than in a separate table lets
                    // remove find both the handler and the cookie from one list entry.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnPlayClickDelegate = value;
                    // List order is add order across all events, which is why duplicate handlers
                    // are removed oldest first.
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            // Matching an OnPlayClick sink needs its OnPlayClick field set and
                            // equal to value; the sink's other fields are not looked at.
                            if (aEventSinkHelper.m_OnPlayClickDelegate != null && aEventSinkHelper.m_OnPlayClickDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                // Without this break a second equal handler would also be reached
                                // in the same call; stopping here means one remove undoes one add.
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// Subscribing here touches no other event; a provider may have OnCallIn handlers alone,
        /// with every other event unsubscribed.
        /// </summary>
        public event ITALRETRAXEvents_OnCallInEventHandler OnCallIn
        {
            add
            {
                // Holding the monitor across the null check, Init, Advise and the list insert
                // means two first subscriptions cannot both run Init.
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // The sink is advised before its OnCallIn field is filled in and then listed;
                    // if Advise fails, neither of those steps happens.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnCallInDelegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            // The caller passes only the handler; the cookie for Unadvise comes
                            // from the sink this test matches.
                            if (aEventSinkHelper.m_OnCallInDelegate != null && aEventSinkHelper.m_OnCallInDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                // Stopping here leaves any further equal OnCallIn handlers
                                // subscribed for later removes.
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// Subscriptions to OnCallOut and to OnCallOut1 are unrelated: each accessor pair reads and
        /// writes its own sink field.
        /// </summary>
        public event ITALRETRAXEvents_OnCallOutEventHandler OnCallOut
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // Each successful call leaves one more sink with the source; there is no check
                    // for a handler that is already subscribed.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnCallOutDelegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        // The bound is the count read before the loop; since a removal is followed
                        // by break, it stays valid for every index visited.
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            if (aEventSinkHelper.m_OnCallOutDelegate != null && aEventSinkHelper.m_OnCallOutDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    // Releasing here when aCount is 1 returns the provider to the
                                    // unconnected state it had right after construction.
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        public event ITALRETRAXEvents_OnHookOffEventHandler OnHookOff
        {
            add
            {
                // Every path into this lock goes through try/finally, so an exception in one
                // subscription does not leave the monitor held.
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    // Setting this field is what later lets the OnHookOff remove find the sink; a
                    // sink without it is invisible to that remove.
                    aEventSinkHelper.m_OnHookOffDelegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            if (aEventSinkHelper.m_OnHookOffDelegate != null && aEventSinkHelper.m_OnHookOffDelegate.Equals(value))
                            {
                                // RemoveAt shifts later sinks down by one index, which is why the
                                // loop has to end right after this match.
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                // Example: OnHookOff subscribed once and nothing else; aCount is
                                // 1, so after Unadvise the point is released and both fields
                                // cleared.
                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// An OnHookOn handler that was never added, or was already removed, matches no sink, and
        /// remove returns without any COM call.
        /// </summary>
        public event ITALRETRAXEvents_OnHookOnEventHandler OnHookOn
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // Here m_ConnectionPoint is the one Init set, either just now or on an earlier
                    // add since the last disconnect.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnHookOnDelegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            // Sinks from other events fail the null test on their OnHookOn field
                            // before Equals is reached.
                            if (aEventSinkHelper.m_OnHookOnDelegate != null && aEventSinkHelper.m_OnHookOnDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    // The list is not kept after disconnecting, so the next Init
                                    // starts from an empty one.
                                    m_aEventSinkHelpers = null;
                                }
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        public event ITALRETRAXEvents_OnRingEventHandler OnRing
        {
            add
            {
                // Both the null test on m_ConnectionPoint and the assignment in Init happen under
                // this lock, which keeps the lazy setup from racing.
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // The source sees as many sinks as there are OnRing handlers, plus the sinks
                    // of other events, all on one connection point.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnRingDelegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            // Because sinks of every event share one list, this test is what
                            // separates OnRing sinks from the rest.
                            if (aEventSinkHelper.m_OnRingDelegate != null && aEventSinkHelper.m_OnRingDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    // From here until the next add, the provider holds no
                                    // reference to the connection point and has no sinks advised
                                    // with the source.
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        public event ITALRETRAXEvents_OnRecFileEventHandler OnRecFile
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // Every event here is advised on the one connection point Init found with its
                    // fixed IID.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    // The sink keeps this handler referenced while it stays listed; remove is how
                    // this code drops that reference.
                    aEventSinkHelper.m_OnRecFileDelegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        // The list can be empty but not null when Init succeeded and the Advise
                        // after it threw; Count is then 0 and the loop body does not run.
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            if (aEventSinkHelper.m_OnRecFileDelegate != null && aEventSinkHelper.m_OnRecFileDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                // Breaking also ends the scan, so a remove costs at most one pass
                                // up to the first match.
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// Disconnecting entirely takes one remove per earlier add across all events, since the
        /// point is released only when the list empties.
        /// </summary>
        public event ITALRETRAXEvents_OnNoAnswerEventHandler OnNoAnswer
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // The cookie written here is the value later handed back to Unadvise.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnNoAnswerDelegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            // Remove compares delegates, not sink objects, so callers unsubscribe
                            // with the handler they subscribed.
                            if (aEventSinkHelper.m_OnNoAnswerDelegate != null && aEventSinkHelper.m_OnNoAnswerDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        public event ITALRETRAXEvents_OnLeaveMessageEventHandler OnLeaveMessage
        {
            add
            {
                // The lock spans the whole add, including the COM Advise call, so a slow Advise
                // holds up every other subscription on this provider.
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnLeaveMessageDelegate = value;
                    // From here on the new sink counts toward aCount in every later remove,
                    // whichever event is being removed.
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            if (aEventSinkHelper.m_OnLeaveMessageDelegate != null && aEventSinkHelper.m_OnLeaveMessageDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                // Only the first equal OnLeaveMessage sink goes; a handler added
                                // three times needs three removes before none remain.
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// Only the OnFaxFinished field of a sink is read or written by this pair.
        /// </summary>
        public event ITALRETRAXEvents_OnFaxFinishedEventHandler OnFaxFinished
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // If no sinks existed before, Init has just created the list and this is its
                    // first entry.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnFaxFinishedDelegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            // A handler for the same method on a different object does not match,
                            // because delegate equality also compares the target.
                            if (aEventSinkHelper.m_OnFaxFinishedDelegate != null && aEventSinkHelper.m_OnFaxFinishedDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    // The release comes after Unadvise, so the last sink is
                                    // disconnected through the point before the point itself is
                                    // let go.
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        public event ITALRETRAXEvents_OnFlashTransOutEventHandler OnFlashTransOut
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // No sink is reused for a second handler; each add gets a new sink holding one
                    // delegate.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnFlashTransOutDelegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        // The scan visits sinks in add order across all events, so OnFlashTransOut
                        // sinks may be interleaved with others.
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            if (aEventSinkHelper.m_OnFlashTransOutDelegate != null && aEventSinkHelper.m_OnFlashTransOutDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                // Example: list holds OnRing h1, OnFlashTransOut h2,
                                // OnFlashTransOut h2; removing h2 takes index 1, unadvises its
                                // cookie, and the sink that moves to index 1 stays.
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// OnCallIn1 has its own sink field and handler type; subscribing here has no effect on
        /// OnCallIn subscriptions, or the reverse.
        /// </summary>
        public event ITALRETRAXEvents_OnCallIn1EventHandler OnCallIn1
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // A failure in Advise leaves the list as it was, so Count still equals the
                    // number of live subscriptions.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnCallIn1Delegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            if (aEventSinkHelper.m_OnCallIn1Delegate != null && aEventSinkHelper.m_OnCallIn1Delegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    // The wrapper is released before the field is nulled, so the
                                    // reference is dropped while the field still names it.
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        public event ITALRETRAXEvents_OnCallOut1EventHandler OnCallOut1
        {
            add
            {
                // Entering the lock before the try ensures Exit in the finally pairs with a
                // successful Enter.
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    // The delegate is stored after the cookie, so a listed sink has both set
                    // whenever remove reads it.
                    aEventSinkHelper.m_OnCallOut1Delegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            // The test reads only the OnCallOut1 field; an OnCallOut sink holding
                            // a handler of another type is skipped.
                            if (aEventSinkHelper.m_OnCallOut1Delegate != null && aEventSinkHelper.m_OnCallOut1Delegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        public event ITALRETRAXEvents_OnHookOff1EventHandler OnHookOff1
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // Each OnHookOff1 handler becomes a separate connection with its own cookie.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnHookOff1Delegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            // A matching sink is found by equality, so the instance passed to
                            // remove need not be the one passed to add.
                            if (aEventSinkHelper.m_OnHookOff1Delegate != null && aEventSinkHelper.m_OnHookOff1Delegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                // One match per call: after the first equal OnHookOff1 sink is
                                // gone, any duplicates stay connected.
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        public event ITALRETRAXEvents_OnHookOn1EventHandler OnHookOn1
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // The sink object is created fresh for this call and is not shared with any
                    // other subscription.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnHookOn1Delegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            if (aEventSinkHelper.m_OnHookOn1Delegate != null && aEventSinkHelper.m_OnHookOn1Delegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                // Example: OnHookOn1 and OnRing1 each subscribed once; removing
                                // OnHookOn1 sees aCount 2, so the connection stays open for
                                // OnRing1.
                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        public event ITALRETRAXEvents_OnRing1EventHandler OnRing1
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // Advise may be called many times on one point; each call adds a connection
                    // rather than replacing an earlier one.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnRing1Delegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            // Sinks without an OnRing1 handler have a null field here and are
                            // passed over.
                            if (aEventSinkHelper.m_OnRing1Delegate != null && aEventSinkHelper.m_OnRing1Delegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                // Leaving the loop keeps the stale aCount from being compared
                                // against a list that has just shrunk.
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        public event ITALRETRAXEvents_OnRecFile1EventHandler OnRecFile1
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // Init runs here only on the first add after construction or after the last
                    // sink was removed.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnRecFile1Delegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            // The path a handler receives is irrelevant to matching; only the
                            // stored delegate is compared.
                            if (aEventSinkHelper.m_OnRecFile1Delegate != null && aEventSinkHelper.m_OnRecFile1Delegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    // With the list gone, a remove for any event now does nothing
                                    // until another add connects again.
                                    m_aEventSinkHelpers = null;
                                }
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        public event ITALRETRAXEvents_OnNoAnswer1EventHandler OnNoAnswer1
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // Advising inside the lock means the list and the source's set of connections
                    // change together from this provider's point of view.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnNoAnswer1Delegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            // An unsubscribed OnNoAnswer1 handler matches nothing and leaves both
                            // the list and the connection unchanged.
                            if (aEventSinkHelper.m_OnNoAnswer1Delegate != null && aEventSinkHelper.m_OnNoAnswer1Delegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    // Both fields are cleared together, so a null
                                    // m_ConnectionPoint and a null list mark the same unconnected
                                    // state.
                                    m_aEventSinkHelpers = null;
                                }
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        public event ITALRETRAXEvents_OnLeaveMessage1EventHandler OnLeaveMessage1
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // The returned cookie is stored before the sink is listed, so remove never
                    // finds a listed sink without one.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnLeaveMessage1Delegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            // Comparison is by Delegate.Equals, so a re-created delegate from the
                            // same method and target is treated as the same handler.
                            if (aEventSinkHelper.m_OnLeaveMessage1Delegate != null && aEventSinkHelper.m_OnLeaveMessage1Delegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                // Only this sink is taken out; the loop does not continue to other
                                // equal sinks.
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        public event ITALRETRAXEvents_OnFaxFinished1EventHandler OnFaxFinished1
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // With the lock held, this Advise cannot overlap a remove that is releasing
                    // the point.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnFaxFinished1Delegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            // Sinks belonging to other events are ruled out by the null test on
                            // their OnFaxFinished1 field.
                            if (aEventSinkHelper.m_OnFaxFinished1Delegate != null && aEventSinkHelper.m_OnFaxFinished1Delegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    // Resetting to null lets the next OnFaxFinished1 add, or any
                                    // other add, reconnect through Init.
                                    m_aEventSinkHelpers = null;
                                }
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        public event ITALRETRAXEvents_OnFlashTransOut1EventHandler OnFlashTransOut1
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    // The integer extension number in this handler's signature plays no part in
                    // add or remove.
                    aEventSinkHelper.m_OnFlashTransOut1Delegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            // Matching OnFlashTransOut1 sinks are distinct from OnFlashTransOut
                            // ones because each pair tests its own field.
                            if (aEventSinkHelper.m_OnFlashTransOut1Delegate != null && aEventSinkHelper.m_OnFlashTransOut1Delegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                // The first equal sink in add order is the one removed; later
                                // duplicates wait for further removes.
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        public event ITALRETRAXEvents_OnRealTimeInfEventHandler OnRealTimeInf
        {
            add
            {
                Monitor.Enter(this);
                try
                {
                    // If this is the first sink, find the connection point and Advise.
                    if (m_ConnectionPoint == null)
                        Init();

                    // Create a new sink
                    ITALRETRAXEvents_SinkHelper aEventSinkHelper = new ITALRETRAXEvents_SinkHelper();
                    // The OnRealTimeInf add follows the same order: connect if needed, advise,
                    // store the delegate, then list the sink.
                    m_ConnectionPoint.Advise(aEventSinkHelper, out aEventSinkHelper.m_dwCookie);

                    aEventSinkHelper.m_OnRealTimeInfDelegate = value;
                    m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
            remove
            {
                Monitor.Enter(this);
                try
                {
                    // Find the sink with the passed in value, there may be dupes, but just remove the first one.
                    if (m_aEventSinkHelpers != null)
                    {
                        int aCount = m_aEventSinkHelpers.Count;
                        for (int aIndex = 0; aIndex < aCount; aIndex++)
                        {
                            ITALRETRAXEvents_SinkHelper aEventSinkHelper = (ITALRETRAXEvents_SinkHelper)m_aEventSinkHelpers[aIndex];
                            // Only sinks whose OnRealTimeInf field is set and equal to value are
                            // candidates.
                            if (aEventSinkHelper.m_OnRealTimeInfDelegate != null && aEventSinkHelper.m_OnRealTimeInfDelegate.Equals(value))
                            {
                                m_aEventSinkHelpers.RemoveAt(aIndex);
                                m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);

                                if (aCount == 1)
                                {
                                    // Released just when this was the last listed sink of any
                                    // event; otherwise the connection point is kept for the
                                    // remaining sinks.
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                break;

                            }
                        }
                    }
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }
        #endregion

        /// <summary>
        /// The cast fails with InvalidCastException at construction if the object is not a
        /// connection-point container; no connection is made until the first add.
        /// </summary>
        public ITALRETRAXEvents_EventProvider(Object ContainerObj)
        {
            m_ConnectionPointContainer = (IConnectionPointContainer)ContainerObj;
        }

        public void Dispose()
        {
            // Finalize is looked up by reflection among instance non-public methods and invoked
            // directly, so whatever finalization the type resolves to runs now on the calling
            // thread.
            GetType().GetMethod("Finalize", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(this, null);
            // Suppressing afterwards keeps the garbage collector from running that finalization a
            // second time.
            GC.SuppressFinalize(this);
        }


    }
}
