using System.Runtime.InteropServices;

namespace INBROWLib
{
    internal sealed partial class _DINbrowEvents_EventProvider
    {
        /// The finalizer: the garbage collector runs the same clean-up as Dispose.
        ~_DINbrowEvents_EventProvider() {
            Cleanup();
        }

        /// Unadvises every sink still connected and releases the connection point.
        private void Cleanup() {
            System.Threading.Monitor.Enter(this);
            try {
                if (m_ConnectionPoint != null) {
                    foreach (_DINbrowEvents_SinkHelper eventSinkHelper in m_aEventSinkHelpers) {
                        m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                    }
                    m_aEventSinkHelpers.Clear();
                    Marshal.ReleaseComObject(m_ConnectionPoint);
                }
            }
            catch (System.Exception) {
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
    }
}
