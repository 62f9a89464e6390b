/*
 * Checks the event provider against the AdViewer in the ExpressViewer namespace, whose LoadItem
 * raises OnBeginLoadItem and then OnEndLoadItem on each advised sink. Each test gets a new viewer
 * and a provider built over it exactly as the runtime would, adds handlers that write into m_Calls
 * or a local, calls LoadItem and compares what arrived; one test instead runs the example program
 * under mono and compares its whole output.
 */
namespace ExpressViewerDll.Tests
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.IO;
    using System.Runtime.InteropServices;
    using ExpressViewer;
    using Xunit;

    public class EventProviderTests
    {
        private readonly AdViewer m_Viewer = new AdViewer();
        private readonly IAdViewerEvents_Event m_Events;
        private readonly List<string> m_Calls = new List<string>();

        public EventProviderTests()
        {
            // As the runtime does: the provider named by the ComEventInterface attribute, over the viewer.
            ComEventInterfaceAttribute attr = (ComEventInterfaceAttribute)Attribute.GetCustomAttribute(typeof(IAdViewerEvents_Event), typeof(ComEventInterfaceAttribute));
            // CreateInstance hands the viewer to the provider's constructor; the type comes from
            // the attribute, so the tests follow whatever provider it names.
            m_Events = (IAdViewerEvents_Event)Activator.CreateInstance(attr.EventProvider, m_Viewer);
        }

        /// <summary>
        /// Each call builds a new closure, so two recorders with the same tag are unequal
        /// delegates; removing a fresh Recorder("never") therefore matches nothing already added.
        /// </summary>
        private IAdViewerEvents_OnBeginLoadItemEventHandler Recorder(string tag)
        {
            return (a, b) => m_Calls.Add(tag + ":" + a);
        }

        [Fact]
        public void ExampleReportsWhatItsHandlersReceive()
        {
            string dir = Path.GetDirectoryName(typeof(EventProviderTests).Assembly.Location);
            string item = Path.Combine(dir, "ExpressViewerExample.exe");
            // The example gets two items: its own file, which exists, and missing.dwf, which does
            // not; the expected output shows True for the first and False for the second, once
            // with both handlers and once with only OnEndLoadItem.
            ProcessStartInfo psi = new ProcessStartInfo("mono", "ExpressViewerExample.exe \"" + item + "\" missing.dwf")
            {
                WorkingDirectory = dir, UseShellExecute = false, RedirectStandardOutput = true
            };
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (Process p = Process.Start(psi))
            {
                string output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                Assert.Equal(0, p.ExitCode);
                string[] expected = {
                    "OnBeginLoadItem: ExpressViewerExample.exe, " + item,
                    "OnEndLoadItem: ExpressViewerExample.exe, " + item + ", True",
                    "OnBeginLoadItem: missing.dwf, missing.dwf",
                    "OnEndLoadItem: missing.dwf, missing.dwf, False",
                    "OnBeginLoadItem handler removed",
                    "OnEndLoadItem: ExpressViewerExample.exe, " + item + ", True",
                    "OnEndLoadItem: missing.dwf, missing.dwf, False",
                    "Provider disposed" };
                // Trimming, dropping carriage returns and splitting on newlines lets the output
                // compare line by line with either line ending.
                Assert.Equal(expected, output.Trim().Replace("\r", "").Split('\n'));
            }
        }

        [Fact]
        public void AddedHandlerReceivesViewerArgumentsUnchanged()
        {
            string path = typeof(EventProviderTests).Assembly.Location;
            object[] got = null;
            m_Events.OnEndLoadItem += (a, b, c) => got = new object[] { a, b, c };
            m_Viewer.LoadItem(path);
            // Expected: the file name, the full path, and a boxed true because the file exists.
            Assert.Equal(new object[] { Path.GetFileName(path), path, true }, got);
        }

        [Fact]
        public void RemovingOneOfTwoHandlersStopsOnlyThatOne()
        {
            IAdViewerEvents_OnBeginLoadItemEventHandler first = Recorder("first"), second = Recorder("second");
            m_Events.OnBeginLoadItem += first;
            m_Events.OnBeginLoadItem += second;
            m_Viewer.LoadItem("a.dwf");
            m_Events.OnBeginLoadItem -= first;
            m_Viewer.LoadItem("b.dwf");
            // Handlers run in the order added: first, then second on a.dwf; on b.dwf only second.
            Assert.Equal(new[] { "first:a.dwf", "second:a.dwf", "second:b.dwf" }, m_Calls);
        }

        [Fact]
        public void RemovingHandlerNeverAddedChangesNothing()
        {
            m_Events.OnBeginLoadItem -= Recorder("never");   // nothing added yet
            IAdViewerEvents_OnBeginLoadItemEventHandler added = Recorder("added");
            m_Events.OnBeginLoadItem += added;
            m_Events.OnBeginLoadItem -= Recorder("never");   // others listed, none matching
            // Removing from OnEndLoadItem, which has no handlers at all, must not throw either.
            m_Events.OnEndLoadItem -= (a, b, c) => { };
            m_Viewer.LoadItem("a.dwf");
            Assert.Equal(new[] { "added:a.dwf" }, m_Calls);
        }

        [Fact]
        public void DisposeUnadvisesEverySink()
        {
            m_Events.OnBeginLoadItem += Recorder("first");
            m_Events.OnBeginLoadItem += Recorder("second");
            m_Events.OnEndLoadItem += (a, b, c) => m_Calls.Add("end:" + a);
            ((IDisposable)m_Events).Dispose();
            m_Viewer.LoadItem("a.dwf");
            // After Dispose every sink is unadvised, so none of the three handlers runs.
            Assert.Empty(m_Calls);
        }
    }
}
