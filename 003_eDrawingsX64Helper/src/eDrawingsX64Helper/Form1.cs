/*
 * Opens one drawing in an embedded eDrawings control and, depending on command-line arguments,
 * either prints it or saves it to another path, then ends the process with an exit code.
 * Form1_Load parses the arguments into fields and opens the document, and from then on the
 * control's events drive the work. A finished load dispatches on the verb to PrintDrawing or
 * ConvertDrawing, and the print and save events close the document and call CloseApp. Printing
 * keeps its progress across events in m_nPrintedJobs and m_nPrintedCopyes. A failed print is
 * retried in WYSIWYG mode before the process gives up.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using System.Drawing.Printing;
using eDrawingHostControl;
using EModelView;
using System.Runtime.InteropServices;

namespace eDrawingsX64Helper
{
    public partial class Form1 : Form
    {
        private const string m_cCONVERT = "convert";
        private const string m_cPRINT = "print";
        private eDrawingHostControl.eDrawingControl eDrawingControl1;
        string m_sVerb;
        string m_sDocumentFile;
        string m_sPrinterName;
        bool m_bBWMode;
        /// <summary>
        /// ExitProcess ends the process immediately with the given code, so no code after a
        /// CloseApp call runs.
        /// </summary>
        [DllImport("kernel32.dll")] static extern void ExitProcess(uint uExitCode);
        /// <summary>
        /// Counts completed copies; after each finished copy it is compared with m_nCopyesToPrint.
        /// </summary>
        int m_nPrintedCopyes;
        /// <summary>
        /// Counts finished jobs within the current copy. Each PrintDrawing call resets it, and it
        /// is compared with the number of page ranges.
        /// </summary>
        int m_nPrintedJobs;
        int m_nCopyesToPrint;
        private string m_sDstFilePath;
 
        #region Visual Form Designer Code

        private System.ComponentModel.IContainer components;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.eDrawingControl1 = new eDrawingHostControl.eDrawingControl();
            this.SuspendLayout();
            // 
            // eDrawingControl1
            // 
            this.eDrawingControl1.BackColor = System.Drawing.Color.White;
            this.eDrawingControl1.EnableFeatures = ((uint)(32u));
            this.eDrawingControl1.Location = new System.Drawing.Point(1, 1);
            this.eDrawingControl1.Name = "eDrawingControl1";
            this.eDrawingControl1.Size = new System.Drawing.Size(802, 551);
            this.eDrawingControl1.TabIndex = 0;
            // 
            // Form1
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(804, 555);
            this.Controls.Add(this.eDrawingControl1);
            this.Name = "Form1";
            this.Text = "Form1";
            this.Load += new System.EventHandler(this.Form1_Load);
            this.ResumeLayout(false);

        }

        #endregion

        #region Log
        /// <summary>
        /// Set from the last argument. The values "no" and "*" turn logging off.
        /// </summary>
        string sLogFilePath = "no";
        private void MsgToLog(string msg)
        {
            if ((sLogFilePath == "*") || (sLogFilePath == "no")) return;
            // Appends when the file exists and creates it otherwise, writing each message as one
            // span element per line. The empty catch swallows write errors, so logging cannot stop
            // a job.
            bool exists = System.IO.File.Exists(sLogFilePath);
            try
            {
                using (System.IO.StreamWriter outputFile = new System.IO.StreamWriter(sLogFilePath, exists, Encoding.UTF8))
                {
                    outputFile.WriteLine("<span>{0}</span>", msg);
                }
            }
            catch { }
        }
        #endregion Log
        #region Application Exit
        /// <summary>
        /// Code 1 means success and becomes process exit code 0; any other value exits with 1.
        /// </summary>
        private void CloseApp(uint uExitCode, string sErr) {
            MsgToLog("CloseApp(" + sErr + ")");
            if (uExitCode == 1) {
                // Return 0 for not use Recover Settings on Client side
                ExitProcess(0);
            } else {
                ExitProcess(1);
            }
        }
        #endregion Application Exit
        #region Constructors
        /// <summary>
        /// PrintDrawing casts these values directly to the control's EMVPrintType, so their numbers
        /// carry the meaning.
        /// </summary>
        public enum MEMVPrintType : int {
            eWYSIWYG = 0,
            eScaleToFit = 1,
            eOneToOne = 2,
            ePrintSelection = 3,
            eScaled = 4,
        }
        /// <summary>
        /// Starts at scale-to-fit. The print-failure handler switches it to WYSIWYG for the retry.
        /// </summary>
        MEMVPrintType m_PrintinScaleMode = MEMVPrintType.eScaleToFit;
        /// <summary>
        /// Page selection parsed from one argument: either "all" in any case, or a comma-separated
        /// list of single pages and first-last ranges.
        /// </summary>
        public class PagesRangeType {
            public bool bPrintAll;
            public List<RangeItemType> ranges = new List<RangeItemType>();
            public PagesRangeType() {
                bPrintAll = true;
            }
            /// <summary>
            /// A piece without '-' becomes a one-page range. Otherwise the text on each side of the
            /// first '-' gives the first and last page. Empty or non-numeric pieces add nothing and
            /// return false.
            /// </summary>
            private bool AppendRange(string substr) {
                if (substr.Length <= 0) return false;
                RangeItemType range = new RangeItemType();
                int index = substr.IndexOf('-');
                if (index < 0) {
                    try {
                        range.nPageFirst = range.nPageLast = Convert.ToInt32(substr);
                        ranges.Add(range);
                    }
                    catch { return false; }
                } else {
                    try {
                        range.nPageFirst = Convert.ToInt32(substr.Substring(0, index));
                        range.nPageLast = Convert.ToInt32(substr.Substring(index + 1));
                        ranges.Add(range);
                    }
                    catch { return false; }
                }
                return true;
            }
            /// <summary>
            /// Example: "1-3,5,,x" yields ranges 1-3 and 5, dropping the empty and "x" pieces.
            /// Returns true only if the list holds at least one range, and new ranges are appended
            /// to any already present.
            /// </summary>
            public bool LoadFromString(string str) {
                str = str.ToLower();
                if (str == "all") {
                    bPrintAll = true;
                    return true;
                }
                bPrintAll = false;
                int lastSeparatorPos = 0;
                // The loop runs one step past the end so that the piece after the last comma is
                // appended too.
                for (int i = 0; i <= str.Length; i++) {
                    if (i == str.Length) {
                        AppendRange(str.Substring(lastSeparatorPos, i - lastSeparatorPos));
                        break;
                    }
                    if (str[i] == ',') {
                        AppendRange(str.Substring(lastSeparatorPos, i - lastSeparatorPos));
                        lastSeparatorPos = i + 1;
                    }
                }
                return (ranges.Count > 0);
            }
            public class RangeItemType {
                public int nPageFirst;
                public int nPageLast;
                public RangeItemType() {
                    nPageFirst = nPageLast = 0;
                }
            }
        }
        PagesRangeType m_PagesRange = new PagesRangeType();
        bool m_bAutoOrientation = true;
        public Form1() {
            InitializeComponent();
        }
        #endregion Constructors
        #region eDrawingsControl Interface Methods
        void CloseDrawing() {
            eDrawingControl1.eDrawingControlWrapper.CloseActiveDoc("");
        }
        /// <summary>
        /// Starts from the named printer's default orientation and, when m_bAutoOrientation is set,
        /// replaces it by comparing sheet width with height. It passes the printer's default paper
        /// kind to page setup. It then prints the whole document in one Print5 call, or makes one
        /// call per page range, whose finished events the handler counts against the range count.
        /// </summary>
        void PrintDrawing(string sFileName) {
            EMVPrintOrientation orientation = EMVPrintOrientation.ePortrait;
            // Reset on every copy so the finished-print handler counts this copy's range jobs from
            // zero.
            m_nPrintedJobs = 0;
            PrintDocument defPrintDocument = new PrintDocument();
            try {
                defPrintDocument.PrinterSettings.PrinterName = m_sPrinterName;
                if (defPrintDocument.PrinterSettings.DefaultPageSettings.Landscape)
                    orientation = EMVPrintOrientation.eLandscape;
            }
            catch { CloseApp(0, "Exception 1 in PrintDrawing()"); }
            try {
                // Errors while reading the sheet size are ignored, leaving the printer's
                // orientation in place.
                if (m_bAutoOrientation) {
                    if (eDrawingControl1.eDrawingControlWrapper.SheetWidth > eDrawingControl1.eDrawingControlWrapper.SheetHeight)
                        orientation = EMVPrintOrientation.eLandscape;
                    else
                        orientation = EMVPrintOrientation.ePortrait;
                }
            }
            catch { }
            try {
                PaperKind defPaperKind = defPrintDocument.PrinterSettings.DefaultPageSettings.PaperSize.Kind;
                // The paper source is always requested as automatic feed.
                PaperSourceKind defPaperSource = PaperSourceKind.AutomaticFeed;
                eDrawingControl1.eDrawingControlWrapper.SetPageSetupOptions(orientation, (int)defPaperKind, 0, 0, 1,
                    (int)defPaperSource, m_sPrinterName, 0, 0, 0, 0);
                // The two branches differ only in the flag before the page bounds and in the
                // bounds passed.
                if (m_PagesRange.bPrintAll)
                    eDrawingControl1.eDrawingControlWrapper.Print5(
                        false,
                        sFileName,
                        false,
                        false,
                        !m_bBWMode,
                        (EMVPrintType)m_PrintinScaleMode,
                        0.0,
                        0, 0,
                        true,
                        0, 0, "");
                else {
                    // An empty range list with bPrintAll off ends the process as a failure.
                    if (m_PagesRange.ranges.Count == 0) CloseApp(0, "PagesRange.ranges.Count = 0");
                    for (int i = 0; i < m_PagesRange.ranges.Count; i++)
                        eDrawingControl1.eDrawingControlWrapper.Print5(
                            false,
                            sFileName,
                            false,
                            false,
                            !m_bBWMode,
                            (EMVPrintType)m_PrintinScaleMode,
                            0.0,
                            0, 0,
                            false,
                            m_PagesRange.ranges[i].nPageFirst,
                            m_PagesRange.ranges[i].nPageLast,
                            "");
                }
            }
            catch {CloseApp(0, "Exception 3 in PrintDrawing()"); }
        }
        void ConvertDrawing()
        {
            // Completion is reported through the saving events, which close the document and exit.
            eDrawingControl1.eDrawingControlWrapper.Save(m_sDstFilePath, false, "");
        }
        #endregion eDrawingsControl Interface Methods
        #region EVENT HANDLERS (Load,FinishedLoadingDocument)
        /// <summary>
        /// Reads "print DOC PRINTER COPIES PAGES BW LOG" or "convert DOC DESTINATION LOG", wires the
        /// control's events and opens DOC; the events carry the job on.
        /// </summary>
        private void Form1_Load(object sender, EventArgs e) {
            string[] args = Environment.GetCommandLineArgs(); // args[0] is the program itself
            // Each argument-count check exits the process, so the indexing that follows is reached
            // only when there are enough entries.
            if (args.Length < 3) CloseApp(0, "Too few arguments");
            m_sVerb = args[1];
            m_sDocumentFile = args[2];
            if (m_sVerb == m_cPRINT) {
                // Print needs args[0] plus seven values, and convert needs args[0] plus four.
                if (args.Length < 8) CloseApp(0, "Too few arguments");
                m_sPrinterName = args[3];
                // A non-numeric copy count leaves 0, which still prints one copy.
                int.TryParse(args[4], out m_nCopyesToPrint);
                m_PagesRange.LoadFromString(args[5]);
                m_bBWMode = (args[6] == "1");
                sLogFilePath = args[7];
            } else {
                // Any verb other than print is parsed as convert here. An unknown verb is rejected
                // only after the document has loaded.
                if (args.Length < 5) CloseApp(0, "Too few arguments");
                m_sDstFilePath = args[3];
                sLogFilePath = args[4];
            }
            MsgToLog("Form1_Load(" + string.Join(" ", args, 1, args.Length - 1) + ")");
            EModelViewControl viewer = eDrawingControl1.eDrawingControlWrapper;
            // The handlers are attached before OpenDoc so they are in place when the control
            // reports the load result.
            viewer.OnFinishedLoadingDocument += eDrawingsControl_OnFinishedLoadingDocument;
            viewer.OnFailedLoadingDocument += eDrawingsControl_OnFailedLoadingDocument;
            viewer.OnFinishedPrintingDocument += eDrawingsControl_OnFinishedPrintingDocument;
            viewer.OnFailedPrintingDocument += eDrawingsControl_OnFailedPrintingDocument;
            viewer.OnFinishedSavingDocument += eDrawingsControl_OnFinishedSavingDocument;
            viewer.OnFailedSavingDocument += eDrawingsControl_OnFailedSavingDocument;
            viewer.OpenDoc(m_sDocumentFile);
        }
        void eDrawingsControl_OnFinishedLoadingDocument(string sFileName) {
            switch (m_sVerb)  // What are we supposed to do?
            {
                case m_cPRINT:
                    PrintDrawing(sFileName);
                    return;
                case m_cCONVERT:
                    ConvertDrawing();
                    return;
            }
            CloseApp(0, "eDrawingsControl_OnFinishedLoadingDocument(" + sFileName + ") failed. Wrong verb value = " + m_sVerb);
        }
        void eDrawingsControl_OnFailedLoadingDocument(string FileName, int ErrorCode, string ErrorString) {
            CloseApp(0, "eDrawingsControl_OnFailedLoadingDocument(" + FileName + ")");
        }
        void eDrawingsControl_OnFailedPrintingDocument(string PrintJobName) {
            // A failure in WYSIWYG mode ends the process. Any other mode is switched to WYSIWYG
            // and the document is printed again, so there is at most one retry.
            if (m_PrintinScaleMode == MEMVPrintType.eWYSIWYG) {
                CloseDrawing();
                CloseApp(0, "eDrawingsControl_OnFailedPrintingDocument(" + PrintJobName + ")");
            }
            m_PrintinScaleMode = MEMVPrintType.eWYSIWYG; // Reset falg and try again.
            PrintDrawing(m_sDocumentFile);
        }
        void eDrawingsControl_OnFinishedPrintingDocument(string PrintJobName) {
            // A copy is done when the jobs of all its page ranges have finished, and the whole
            // document is printed again until the target is reached: with 3 copies the job runs
            // three times. A target of 0 or 1 stops after the first copy.
            if (!m_PagesRange.bPrintAll && ++m_nPrintedJobs < m_PagesRange.ranges.Count) return;
            m_nPrintedCopyes++;
            if (m_nPrintedCopyes < m_nCopyesToPrint)
                PrintDrawing(m_sDocumentFile);
            else {
                CloseDrawing();
                CloseApp(1, "eDrawingsControl_OnFinishedPrintingDocument(" + PrintJobName + ")");
            }
        }
        /// <summary>
        /// A successful save closes the document and exits with process code 0 through CloseApp(1,
        /// ...).
        /// </summary>
        void eDrawingsControl_OnFinishedSavingDocument() {
            CloseDrawing();
            CloseApp(1, "eDrawingsControl_OnFinishedSavingDocument()");
        }
        void eDrawingsControl_OnFailedSavingDocument(string FileName, int ErrorCode, string ErrorString) {
            CloseDrawing();
            CloseApp(0, "eDrawingsControl_OnFailedSavingDocument(" + FileName + ")");
        }
        #endregion EVENT HANDLERS
    }
}
