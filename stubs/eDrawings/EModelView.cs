// Stand-in for the eDrawings viewer interop types (EModelView): the viewer object with the
// methods, properties and events the helper uses. No rendering: it checks and copies files, reports
// finished print jobs on standard output and raises its events through the host's message loop.
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace EModelView
{
    public enum EMVPrintOrientation { ePortrait, eLandscape }

    public enum EMVPrintType { eWYSIWYG = 0, eScaleToFit = 1, eOneToOne = 2, ePrintSelection = 3, eScaled = 4 }

    public class EModelViewControl
    {
        public event Action<string> OnFinishedLoadingDocument;
        public event Action<string, int, string> OnFailedLoadingDocument;
        public event Action<string> OnFinishedPrintingDocument;
        public event Action<string> OnFailedPrintingDocument;
        public event Action OnFinishedSavingDocument;
        public event Action<string, int, string> OnFailedSavingDocument;

        private readonly Control m_Host;
        private string m_sDocument;
        private Size? m_SheetSize;
        private string m_sPageSetup = "";

        public EModelViewControl(Control host) { m_Host = host; }

        // Events arrive later, as the viewer's do, not inside the call that causes them.
        private void Raise(Action raise) { m_Host.BeginInvoke(raise); }

        public double SheetWidth { get { return m_SheetSize.Value.Width; } }
        public double SheetHeight { get { return m_SheetSize.Value.Height; } }

        public void OpenDoc(string FileName) {
            try {
                using (File.OpenRead(FileName)) { }
                m_sDocument = FileName;
                // The sheet size is known only for documents that are images.
                try { using (Image image = Image.FromFile(FileName)) m_SheetSize = image.Size; }
                catch { m_SheetSize = null; }
                Raise(() => OnFinishedLoadingDocument?.Invoke(FileName));
            }
            catch (Exception ex) {
                Raise(() => OnFailedLoadingDocument?.Invoke(FileName, 1, ex.Message));
            }
        }

        public void CloseActiveDoc(string Options) {
            m_sDocument = null;
            m_SheetSize = null;
        }

        public void SetPageSetupOptions(EMVPrintOrientation Orientation, int PaperSize, int PaperLength, int PaperWidth,
            int Copies, int Source, string Printer, int TopMargin, int BottomMargin, int LeftMargin, int RightMargin) {
            m_sPageSetup = "printer=" + Printer + " orientation=" + Orientation + " paper=" + PaperSize;
        }

        public void Print5(bool ShowDialog, string PrintJobName, bool ShadedData, bool DraftQuality, bool Color,
            EMVPrintType PrintType, double Scale, int CenteringOffsetX, int CenteringOffsetY, bool PrintAll,
            int PageFirst, int PageLast, string PrintToFileName) {
            if (m_sDocument == null) {
                Raise(() => OnFailedPrintingDocument?.Invoke(PrintJobName));
                return;
            }
            // The job's line is written when the job finishes, as a printed sheet comes out then.
            string sJob = "Print5 " + m_sDocument + " " + m_sPageSetup + " color=" + Color + " type=" + PrintType
                + " pages=" + (PrintAll ? "all" : PageFirst + "-" + PageLast);
            Raise(() => { Console.WriteLine(sJob); OnFinishedPrintingDocument?.Invoke(PrintJobName); });
        }

        public void Save(string FileName, bool Flag, string Options) {
            try {
                File.Copy(m_sDocument, FileName, true);
                Raise(() => OnFinishedSavingDocument?.Invoke());
            }
            catch (Exception ex) {
                Raise(() => OnFailedSavingDocument?.Invoke(FileName, 1, ex.Message));
            }
        }
    }
}
