// Stand-in for the Express Viewer control (a host program): a connection-point container with one
// connection point, for IAdViewerEvents, that raises the load events on every advised sink.
namespace ExpressViewer
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    using ExpressViewerDll;

    public class AdViewer : IConnectionPointContainer, IConnectionPoint
    {
        private readonly Dictionary<int, IAdViewerEvents> m_Sinks = new Dictionary<int, IAdViewerEvents>();
        private int m_LastCookie;

        public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP)
        {
            if (riid != typeof(IAdViewerEvents).GUID)
                throw new COMException("No connection point for " + riid, unchecked((int)0x80040200)); // CONNECT_E_NOCONNECTION
            ppCP = this;
        }

        public void Advise(object pUnkSink, out int pdwCookie)
        {
            pdwCookie = ++m_LastCookie;
            m_Sinks.Add(pdwCookie, (IAdViewerEvents)pUnkSink);
        }

        public void Unadvise(int dwCookie)
        {
            m_Sinks.Remove(dwCookie);
        }

        /// <summary>
        /// Loads the file: OnBeginLoadItem(name, path), then OnEndLoadItem(name, path, whether the file exists).
        /// </summary>
        public void LoadItem(string path)
        {
            string name = Path.GetFileName(path);
            foreach (IAdViewerEvents sink in new List<IAdViewerEvents>(m_Sinks.Values))
                sink.OnBeginLoadItem(name, path);
            bool loaded = File.Exists(path);
            foreach (IAdViewerEvents sink in new List<IAdViewerEvents>(m_Sinks.Values))
                sink.OnEndLoadItem(name, path, loaded);
        }

        public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum) { throw new NotImplementedException(); }
        public void GetConnectionInterface(out Guid pIID) { throw new NotImplementedException(); }
        public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC) { throw new NotImplementedException(); }
        public void EnumConnections(out IEnumConnections ppEnum) { throw new NotImplementedException(); }
    }
}
