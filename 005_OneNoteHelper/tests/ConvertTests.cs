/*
 * Runs OneNoteHelper.exe under mono with convert arguments in the order verb, section, format,
 * output, a fifth value and log path, and checks its exit code and the files it leaves. A publish
 * must replace an existing output and remove its working copy from the temp folder; a missing
 * section or a missing sixth argument must give exit code 1.
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace OneNoteHelper.Tests
{
    public class ConvertTests
    {
        // The helper reads its log path in lower case, so the folder name is kept lower case.
        private readonly string m_sDir = Path.Combine(Path.GetTempPath(), "onenote-" + Guid.NewGuid().ToString("N"));

        public ConvertTests()
        {
            Directory.CreateDirectory(m_sDir);
        }

        private int RunHelper(params string[] args)
        {
            // The arguments are joined into one list with each one quoted, so paths with spaces
            // stay whole.
            var psi = new ProcessStartInfo("mono", "OneNoteHelper.exe \"" + string.Join("\" \"", args) + "\"")
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
                WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory,
            };
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (var p = Process.Start(psi))
            {
                // Standard output is drained before waiting so the helper cannot block on a full
                // pipe.
                p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return p.ExitCode;
            }
        }

        [Fact]
        public void ConvertPublishesPdfOverExistingOutputAndRemovesWorkingCopy()
        {
            string sSection = Path.Combine(m_sDir, "Notes.one");
            string sOutput = Path.Combine(m_sDir, "Notes.pdf");
            File.WriteAllText(sSection, "section");
            File.WriteAllText(sOutput, "old output");

            Assert.Equal(0, RunHelper("convert", sSection, "pdf", sOutput, "x", Path.Combine(m_sDir, "log.html")));

            Assert.StartsWith("%PDF", File.ReadAllText(sOutput));
            // The helper's working copy of the section, under OneNoteHelper in the temp folder,
            // must be gone after a successful run.
            Assert.False(File.Exists(Path.Combine(Path.GetTempPath(), "OneNoteHelper", "Notes.one")));
            Assert.Contains("ProcessedPages=", File.ReadAllText(Path.Combine(m_sDir, "log.html")));
        }

        [Fact]
        public void MissingSectionFails()
        {
            string sOutput = Path.Combine(m_sDir, "out.pdf");
            Assert.Equal(1, RunHelper("convert", Path.Combine(m_sDir, "none.one"), "pdf", sOutput, "x", Path.Combine(m_sDir, "log.html")));
            // A failed run must not create the output file.
            Assert.False(File.Exists(sOutput));
        }

        [Fact]
        public void TooFewArgumentsFail()
        {
            Assert.Equal(1, RunHelper("convert", Path.Combine(m_sDir, "a.one"), "pdf", Path.Combine(m_sDir, "out.pdf"), "x"));
        }
    }
}
