namespace ExpressViewerExample
{
    using System;
    using System.Runtime.InteropServices;
    using ExpressViewerDll;

    /// <summary>
    /// Does the host's part: creates the event provider over the viewer as the runtime does, from the
    /// ComEventInterface attribute, handles two events while the viewer loads the items given as
    /// arguments, removes one handler, loads again and disposes the provider.
    /// </summary>
    internal static class Program
    {
        private static void Main(string[] args)
        {
            ExpressViewer.AdViewer viewer = new ExpressViewer.AdViewer();
            ComEventInterfaceAttribute attr = (ComEventInterfaceAttribute)Attribute.GetCustomAttribute(typeof(IAdViewerEvents_Event), typeof(ComEventInterfaceAttribute));
            IAdViewerEvents_Event events = (IAdViewerEvents_Event)Activator.CreateInstance(attr.EventProvider, viewer);

            IAdViewerEvents_OnBeginLoadItemEventHandler onBegin = (a, b) => Console.WriteLine("OnBeginLoadItem: {0}, {1}", a, b);
            IAdViewerEvents_OnEndLoadItemEventHandler onEnd = (a, b, c) => Console.WriteLine("OnEndLoadItem: {0}, {1}, {2}", a, b, c);
            events.OnBeginLoadItem += onBegin;
            events.OnEndLoadItem += onEnd;
            foreach (string item in args)
                viewer.LoadItem(item);

            events.OnBeginLoadItem -= onBegin;
            Console.WriteLine("OnBeginLoadItem handler removed");
            foreach (string item in args)
                viewer.LoadItem(item);

            ((IDisposable)events).Dispose();
            Console.WriteLine("Provider disposed");
        }
    }
}
