// Stand-in for the Outlook.Application COM server (Microsoft Outlook) as OutlookHelper drives it
// late-bound: Version, Session (GetDefaultFolder(6).Items, OpenSharedItem), CreateItemFromTemplate,
// Quit, and the mail item's Subject, UnRead, SaveAs and Close. The inbox is the folder named by the
// environment variable OUTLOOK_INBOX; each .msg file in it is one item, read with MsgReader.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using MsgReader.Outlook;

namespace Outlook
{
    [ProgId("Outlook.Application")]
    public class Application
    {
        private readonly NameSpace m_oSession = new NameSpace();

        public string Version
        {
            get { return typeof(Application).Assembly.GetName().Version.ToString(); }
        }

        public NameSpace Session
        {
            get { return m_oSession; }
        }

        public MailItem CreateItemFromTemplate(string sPath)
        {
            return new MailItem(sPath);
        }

        // Nothing is kept running or open between calls, so there is nothing to stop.
        public void Quit()
        {
        }
    }

    public class NameSpace
    {
        private const int olFolderInbox = 6;

        public Folder GetDefaultFolder(int nFolder)
        {
            if (nFolder != olFolderInbox)
                throw new ArgumentException("Only the inbox (6) is held by this stand-in.");
            return new Folder(Environment.GetEnvironmentVariable("OUTLOOK_INBOX"));
        }

        public MailItem OpenSharedItem(string sPath)
        {
            return new MailItem(sPath);
        }
    }

    public class Folder
    {
        private readonly string m_sPath;

        public Folder(string sPath)
        {
            m_sPath = sPath;
        }

        public IEnumerable<MailItem> Items
        {
            get { return Directory.GetFiles(m_sPath, "*.msg").OrderBy(s => s).Select(s => new MailItem(s)).ToList(); }
        }
    }

    public class MailItem
    {
        private const int olMSG = 3;
        private const string PR_MESSAGE_FLAGS = "0E07";
        private const int MSGFLAG_READ = 1;
        private readonly string m_sPath;

        public MailItem(string sPath)
        {
            m_sPath = sPath;
            using (var msg = new Storage.Message(sPath))
            {
                Subject = msg.Subject;
                object oFlags = msg.GetMapiProperty(PR_MESSAGE_FLAGS);
                UnRead = oFlags == null || (Convert.ToInt32(oFlags) & MSGFLAG_READ) == 0;
            }
        }

        public string Subject { get; private set; }

        public bool UnRead { get; private set; }

        public void SaveAs(string sPath, int nType)
        {
            if (nType != olMSG)
                throw new NotSupportedException("Only olMSG (3) is written by this stand-in.");
            File.Copy(m_sPath, sPath, true);
        }

        // The item holds no file open and is never changed, so there is nothing to save or discard.
        public void Close(int nSaveMode)
        {
        }
    }
}
