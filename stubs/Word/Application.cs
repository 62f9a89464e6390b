// Stands in for the Word.Application automation server (Microsoft Word) that WordHelper creates
// late-bound: the settings it changes on a new instance, Options, WordBasic, AddIns,
// ActivePrinter, Version, Documents and Quit.
using System.Drawing.Printing;
using System.Runtime.InteropServices;

namespace Word
{
    [ProgId("Word.Application")]
    public class Application
    {
        private string m_sActivePrinter = new PrinterSettings().PrinterName;

        public bool Visible { get; set; }
        public int DisplayAlerts { get; set; }
        public bool DisplayRecentFiles { get; set; }
        public int FeatureInstall { get; set; }
        public int AutomationSecurity { get; set; }
        public bool DisplayDocumentInformationPanel { get; set; }
        public Options Options { get; } = new Options();
        public WordBasic WordBasic { get; } = new WordBasic();
        public AddIns AddIns { get; } = new AddIns();
        public Documents Documents { get; } = new Documents();

        public string ActivePrinter
        {
            get { return m_sActivePrinter; }
            set { m_sActivePrinter = value; }
        }

        public string Version
        {
            get { return typeof(Application).Assembly.GetName().Version.ToString(); }
        }

        public void Quit()
        {
            Documents.Clear();
        }
    }
}
