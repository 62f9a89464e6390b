namespace ExpressViewerDll {
    
    internal sealed partial class IAdViewerEvents_EventProvider {
        
        /// <summary>
        /// Called by Dispose at teardown: unadvises every listed sink and releases the connection
        /// point. Failures are swallowed, since nothing can act on them at that point.
        /// </summary>
        public void Finalize() {
            lock (this) {
                try {
                    if ((this.m_ConnectionPoint != null)) {
                        int len = this.m_aEventSinkHelpers.Count;
                        for (int i = 0; (i < len); i = (i + 1)) {
                            IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                        }
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                    }
                }
                catch (System.Exception) {
                }
            }
        }
    }
}
