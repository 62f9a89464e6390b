/*
 * Runs the built helper as a separate mono process with the argument lists its users pass, then
 * checks the exit code, the "Print5 " lines on standard output and the HTML log; the page-range
 * parser is also called in process. xUnit makes a new instance per test, so each test gets its own
 * temporary folder holding a 40×20 bitmap as the drawing and a log path, and Dispose removes the
 * folder. Every process test goes through Run, which uses that folder as the working directory, so
 * relative names such as missing.bmp resolve there.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using eDrawingsX64Helper;
using Xunit;

namespace eDrawingsX64Helper.Tests
{
    public class HelperTests : IDisposable
    {
        private readonly string m_sDir = Path.Combine(Path.GetTempPath(), "edx64-" + Guid.NewGuid().ToString("N"));
        private readonly string m_sDoc;
        private readonly string m_sLog;

        public HelperTests() {
            Directory.CreateDirectory(m_sDir);
            m_sDoc = Path.Combine(m_sDir, "drawing.bmp");
            m_sLog = Path.Combine(m_sDir, "log.html");
            // The bitmap only has to be loadable; Convert_WritesTheDestination expects the
            // destination to match its bytes exactly.
            using (Bitmap sheet = new Bitmap(40, 20)) sheet.Save(m_sDoc);
        }

        public void Dispose() { Directory.Delete(m_sDir, true); }

        // Starts the helper as its users do and gives its exit code and standard output. Mono's
        // WinForms now and then fails to open the virtual display at start; such a run is repeated.
        private int Run(out string output, params string[] args) {
            string exe = Path.Combine(Path.GetDirectoryName(typeof(Form1).Assembly.Location), "eDrawingsX64Helper.exe");
            // Each argument is wrapped in double quotes so a path with spaces stays one argument.
            ProcessStartInfo info = new ProcessStartInfo("mono",
                "\"" + exe + "\" " + string.Join(" ", args.Select(a => "\"" + a + "\""))) {
                UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true, WorkingDirectory = m_sDir };
            // MONO_IOMAP=all lets Mono treat backslashes as separators and match file names
            // regardless of case, as on Windows.
            info.EnvironmentVariables["MONO_IOMAP"] = "all";
            for (int attempt = 1; ; attempt++)
                using (Process process = Process.Start(info)) {
                    // Standard error is drained in the background while standard output is read to
                    // the end; reading one fully before the other could stall once the unread pipe
                    // fills.
                    var error = process.StandardError.ReadToEndAsync();
                    output = process.StandardOutput.ReadToEnd();
                    // A helper still running after 60 seconds is killed and the test fails instead
                    // of hanging.
                    if (!process.WaitForExit(60000)) { process.Kill(); Assert.Fail("helper did not end"); }
                    // Only runs 1 and 2 are repeated on the display error; the third run's exit
                    // code is returned whatever its error output says.
                    if (attempt < 3 && error.Result.Contains("Could not open display")) continue;
                    return process.ExitCode;
                }
        }

        [Theory]
        [InlineData("all", "2", "0", 2, "pages=all", "color=True")]
        [InlineData("1,3-5", "2", "1", 4, "pages=3-5", "color=False")]
        [InlineData("1,3-5", "1", "1", 2, "pages=3-5", "color=False")]
        public void Print_AsksTheControlOncePerCopyAndRange(string pages, string copies, string bw, int calls, string page, string color) {
            string output;
            Assert.Equal(0, Run(out output, "print", m_sDoc, "PDF", copies, pages, bw, m_sLog));
            // One "Print5 " line per call to the control; e.g. pages "1,3-5" with 2 copies gives 2
            // ranges × 2 copies = 4 calls, while "all" with 2 copies gives 2.
            string[] prints = output.Split('\n').Where(l => l.StartsWith("Print5 ")).ToArray();
            Assert.Equal(calls, prints.Length);
            Assert.All(prints, l => Assert.Contains("printer=PDF orientation=eLandscape", l));
            // bw "0" must give color=True on every call, and "1" must give color=False.
            Assert.All(prints, l => Assert.Contains(color, l));
            // At least one call must end with the expected range text, e.g. "pages=3-5" or
            // "pages=all".
            Assert.Contains(prints, l => l.EndsWith(page));
            Assert.Contains("OnFinishedPrintingDocument", File.ReadAllText(m_sLog));
        }

        [Fact]
        public void Convert_WritesTheDestination() {
            string output, dst = Path.Combine(m_sDir, "out.bmp");
            Assert.Equal(0, Run(out output, "convert", m_sDoc, dst, m_sLog));
            Assert.Equal(File.ReadAllBytes(m_sDoc), File.ReadAllBytes(dst));
        }

        /// <summary>
        /// Each case fails at a different step: a missing file at load, an unknown printer at
        /// print, page text with no readable range, a save into a folder that does not exist, and a
        /// verb whose case differs from "convert".
        /// </summary>
        [Theory]
        [InlineData("print|missing.bmp|PDF|1|all|0", "OnFailedLoadingDocument")]
        [InlineData("print|DOC|NoSuchPrinter|1|all|0", "Exception 1 in PrintDrawing()")]
        [InlineData("print|DOC|PDF|1|x|0", "PagesRange.ranges.Count = 0")]
        [InlineData("convert|DOC|nodir\\out.bmp", "OnFailedSavingDocument")]
        [InlineData("Convert|DOC|out.bmp", "Wrong verb value = Convert")]
        public void FailingJobs_EndWithExitCode1(string cmd, string logged) {
            string output;
            // DOC becomes the bitmap's path and the log path is appended before splitting on "|";
            // e.g. the last case becomes Convert, the bitmap path, out.bmp and the log path.
            string[] args = (cmd.Replace("DOC", m_sDoc) + "|" + m_sLog).Split('|');
            Assert.Equal(1, Run(out output, args));
            Assert.Contains(logged, File.ReadAllText(m_sLog));
        }

        [Fact]
        public void TooFewArguments_EndWithExitCode1() {
            string output;
            // The log path is left off, so print gets only 6 arguments and must be refused; no log
            // is checked because none was named.
            Assert.Equal(1, Run(out output, "print", m_sDoc, "PDF", "1", "all", "0"));
        }

        /// <summary>
        /// "ALL" matches in any case and leaves no ranges; a single page n becomes the range n-n,
        /// and an unreadable item is skipped while the others load; text with no readable item
        /// gives false.
        /// </summary>
        [Theory]
        [InlineData("ALL", true, true, "")]
        [InlineData("1,3-5,x", true, false, "1-1,3-5")]
        [InlineData("x,", false, false, "")]
        public void LoadFromString_ReadsPageRanges(string text, bool loaded, bool all, string ranges) {
            Form1.PagesRangeType range = new Form1.PagesRangeType();
            Assert.Equal(loaded, range.LoadFromString(text));
            Assert.Equal(all, range.bPrintAll);
            // Ranges are rendered as first-last joined by commas, so an empty list gives the empty
            // string.
            Assert.Equal(ranges, string.Join(",", range.ranges.Select(r => r.nPageFirst + "-" + r.nPageLast)));
        }
    }
}
