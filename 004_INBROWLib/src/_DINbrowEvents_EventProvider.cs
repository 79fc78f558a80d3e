/*
 * Exposes a COM connection point's events as the .NET event SelectionChanged. The connection point
 * is looked up lazily on the first subscription. Each handler gets its own sink helper, registered
 * with Advise under its own cookie. Removing a handler unadvises its helper, and removing the last
 * one releases the connection point and clears the list, so the next add looks it up again. All
 * add and remove work runs under a lock on the provider instance.
 */
#pragma warning disable 1591

namespace INBROWLib {
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;

    /// Event provider and sinkhelper implementation for _DINbrowEvents.
    internal sealed partial class _DINbrowEvents_EventProvider : _DINbrowEvents_Event, IDisposable {
        /// IConnectionPointContainer object, provided by caller, which is provided by the Event source
        private IConnectionPointContainer m_ConnectionPointContainer;
        /// ArrayList to hold all events sink added.
        private ArrayList m_aEventSinkHelpers;
        /// IConnectionPoint object
        private IConnectionPoint m_ConnectionPoint;

        /// Init our connection point.
        private void Init() {
            IConnectionPoint pCP = null;
            // Only called when no connection point is held, which is on the first add or after the
            // last handler was removed.
            Guid IID_DINbrowEvents = new Guid(0x6bd5e9c8, 0xb40b, 0x11d1, 0xaa, 0xbb, 0x00, 0x60, 0x97, 0x4a, 0x3c, 0x7d);
            m_ConnectionPointContainer.FindConnectionPoint(ref IID_DINbrowEvents, out pCP);
            m_ConnectionPoint = pCP;
            m_aEventSinkHelpers = new ArrayList();
        }

        public event _DINbrowEvents_SelectionChangedEventHandler SelectionChanged {
            /// Add an event sink.
            /// _DINbrowEvents_SelectionChangedEventHandler : EventHandler to receive SelectionChanged event
            add {
                // The lock keeps add and remove from interleaving on the shared list and
                // connection point.
                System.Threading.Monitor.Enter(this);

                try {
                    if (m_ConnectionPoint == null) {
                        Init();
                    }

                    _DINbrowEvents_SinkHelper eventSinkHelper = new _DINbrowEvents_SinkHelper();
                    int cookie;
                    // Advise registers this sink with the COM source and returns the cookie
                    // Unadvise needs later; two handlers give two sinks and two cookies.
                    m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
                    eventSinkHelper.m_dwCookie = cookie;
                    eventSinkHelper.m_SelectionChangedDelegate = value;
                    m_aEventSinkHelpers.Add(eventSinkHelper);
                }
                finally {
                    System.Threading.Monitor.Exit(this);
                }
            }

            /// Public remove event sink method
            remove {
                System.Threading.Monitor.Enter(this);
                try {
                    // The list is null before any add and after the last removal, and then removal
                    // does nothing.
                    if (m_aEventSinkHelpers != null) {
                        int helperCount = m_aEventSinkHelpers.Count;
                        for (int index = 0; index < helperCount; index++) {
                           _DINbrowEvents_SinkHelper eventSinkHelper = (_DINbrowEvents_SinkHelper)m_aEventSinkHelpers[index];
                            // Only the first matching helper is removed, so a handler added twice
                            // must be removed twice.
                            if (eventSinkHelper.m_SelectionChangedDelegate != null && eventSinkHelper.m_SelectionChangedDelegate.Equals(value)) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);

                                // The count was taken before RemoveAt, so 1 means the list is now
                                // empty; nulling both fields makes the next add call Init.
                                if (helperCount <= 1) {
                                    Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }

                                break;
                            }
                        }
                    }
                }
                finally {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }

        /// Constructor: _DINbrowEvents_EventProvider class
        /// <param name="ConnectionPointContainer">IConnectionPointContainer object which is associated with the Event source</param>
        public _DINbrowEvents_EventProvider(Object ConnectionPointContainer) {
            // The cast throws if the object does not implement IConnectionPointContainer; the
            // container is kept for Init.
            m_ConnectionPointContainer = (IConnectionPointContainer)ConnectionPointContainer;
        }

        /// Public clean up method.
        public void Dispose() {
            Cleanup();  /// The same clean-up as the finalizer.
            // Finalization is skipped because the clean-up has already run.
            GC.SuppressFinalize(this);
        }
    }
}
