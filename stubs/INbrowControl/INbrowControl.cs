// Stand-in for the node-browser ActiveX control, which can't be had here: a plain managed object
// with the control's dispatch interface and its SelectionChanged connection point.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using INBROWLib;

namespace INbrowControl
{
    public class INbrowStandIn : _DINbrow, IConnectionPointContainer
    {
        private readonly List<string> m_nodes;
        private readonly SelectionPoint m_point;

        public string Selected { get; private set; }

        public INbrowStandIn(params string[] nodes)
        {
            m_nodes = new List<string>(nodes);
            m_point = new SelectionPoint(this);
        }

        /// Selects the node of that name and tells every advised sink; false when there is none.
        public bool SetSelected(string pszName)
        {
            if (!m_nodes.Contains(pszName))
                return false;
            Selected = pszName;
            m_point.Fire();
            return true;
        }

        public void AboutBox()
        {
            Console.WriteLine("INbrow node browser (stand-in), " + m_nodes.Count + " nodes");
        }

        public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP)
        {
            if (riid != typeof(_DINbrowEvents).GUID)
                throw new COMException("No such connection point", unchecked((int)0x80040200));
            ppCP = m_point;
        }

        public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum)
        {
            // Throws NotSupportedException, where a COM IConnectionPointContainer returns an
            // enumerator of its connection points.
            throw new NotSupportedException();
        }
    }

    internal class SelectionPoint : IConnectionPoint
    {
        private readonly IConnectionPointContainer m_container;
        private readonly Dictionary<int, _DINbrowEvents> m_sinks = new Dictionary<int, _DINbrowEvents>();
        private int m_lastCookie;

        public SelectionPoint(IConnectionPointContainer container)
        {
            m_container = container;
        }

        public void Fire()
        {
            foreach (_DINbrowEvents sink in new List<_DINbrowEvents>(m_sinks.Values))
                sink.SelectionChanged();
        }

        public void Advise(object pUnkSink, out int pdwCookie)
        {
            pdwCookie = ++m_lastCookie;
            // The sink is cast without a check, so a sink lacking _DINbrowEvents throws
            // InvalidCastException, where a COM connection point returns CONNECT_E_CANNOTCONNECT.
            m_sinks.Add(pdwCookie, (_DINbrowEvents)pUnkSink);
        }

        public void Unadvise(int dwCookie)
        {
            if (!m_sinks.Remove(dwCookie))
                throw new COMException("Not connected", unchecked((int)0x80040200));
        }

        public void GetConnectionInterface(out Guid pIID)
        {
            pIID = typeof(_DINbrowEvents).GUID;
        }

        public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC)
        {
            ppCPC = m_container;
        }

        public void EnumConnections(out IEnumConnections ppEnum)
        {
            throw new NotSupportedException();
        }
    }
}
