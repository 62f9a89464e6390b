// Stand-in for the OneNote interop assembly and the OneNote application (a host program that is
// not rebuilt): only the types and members the OneNoteHelper calls. A class with the ProgId
// "OneNote.Application" is what CreateObject finds; it opens a section file by its path and
// publishes it as a one-page blank PDF.
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

namespace Microsoft.Office.Interop.OneNote
{
    public enum PublishFormat
    {
        pfPDF = 3,
    }

    public interface Application
    {
        Windows Windows { get; }
        void OpenHierarchy(string bstrPath, string bstrRelativeToObjectID, out string pbstrObjectID);
        void NavigateTo(string bstrHierarchyObjectID, string bstrObjectID, bool fNewWindow);
        void Publish(string bstrHierarchyID, string bstrTargetFilePath, PublishFormat pfPublishFormat);
    }

    public class Windows
    {
        public Window CurrentWindow { get; internal set; }
    }

    /// <summary>The stand-in shows no window, so its handle is 0.</summary>
    public class Window
    {
        public ulong WindowHandle { get; internal set; }
    }

    [ProgId("OneNote.Application")]
    public class ApplicationClass : Application
    {
        public Windows Windows { get; } = new Windows();

        /// <summary>The object ID of an opened section is its file path.</summary>
        public void OpenHierarchy(string bstrPath, string bstrRelativeToObjectID, out string pbstrObjectID)
        {
            if (!File.Exists(bstrPath)) throw new FileNotFoundException("The section does not exist.", bstrPath);
            pbstrObjectID = bstrPath;
        }

        public void NavigateTo(string bstrHierarchyObjectID, string bstrObjectID, bool fNewWindow)
        {
            if (!File.Exists(bstrHierarchyObjectID)) throw new ArgumentException("Unknown object ID.");
            Windows.CurrentWindow = new Window();
        }

        public void Publish(string bstrHierarchyID, string bstrTargetFilePath, PublishFormat pfPublishFormat)
        {
            if (!File.Exists(bstrHierarchyID)) throw new ArgumentException("Unknown object ID.");
            if (pfPublishFormat != PublishFormat.pfPDF) throw new NotSupportedException(pfPublishFormat.ToString());
            string[] objects = {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 612 792] >>",
            };
            var pdf = new StringBuilder("%PDF-1.4\n");
            var offsets = new StringBuilder();
            for (int i = 0; i < objects.Length; i++)
            {
                offsets.AppendFormat("{0:D10} 00000 n \n", pdf.Length);
                pdf.AppendFormat("{0} 0 obj\n{1}\nendobj\n", i + 1, objects[i]);
            }
            int xref = pdf.Length;
            pdf.AppendFormat("xref\n0 {0}\n0000000000 65535 f \n{1}", objects.Length + 1, offsets);
            pdf.AppendFormat("trailer\n<< /Size {0} /Root 1 0 R >>\nstartxref\n{1}\n%%EOF\n", objects.Length + 1, xref);
            File.WriteAllText(bstrTargetFilePath, pdf.ToString(), Encoding.ASCII);
        }
    }
}
