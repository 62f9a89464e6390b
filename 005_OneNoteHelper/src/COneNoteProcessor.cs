/*
 * Converts a OneNote file to PDF from the command line. OneNoteHelperLoadCMD must run first,
 * because it reads the action, input path, format, output path and log path into fields.
 * ProcessOneNoteFile then opens a processable copy of the file in a OneNote COM instance and hides
 * OneNote's window. It publishes the section as PDF under a unique temporary name derived from the
 * output path and moves that file onto the output path. At the end it releases the COM object and
 * deletes the processable file.
 */
using System;
using System.Runtime.InteropServices;

namespace OneNoteHelper
{
    internal class COneNoteProcessor : CCommon
    {
        /// <summary>
        /// Values match the Win32 ShowWindow nCmdShow codes; Maximize and ShowMaximized share 3.
        /// </summary>
        public enum ShowWindowCommands
        {
            Hide = 0,
            Normal = 1,
            ShowMinimized = 2,
            Maximize = 3,
            ShowMaximized = 3,
            ShowNoActivate = 4,
            Show = 5,
            Minimize = 6,
            ShowMinNoActive = 7,
            ShowNA = 8,
            Restore = 9,
            ShowDefault = 10,
            ForceMinimize = 11,
        }
        [DllImport("user32", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        private static extern int ShowWindow(nint handle, int nCmdShow);
        const int pfPDF = 3;
        private Microsoft.Office.Interop.OneNote.Application m_OneNoteApp;
        public string m_sOutputFMT;
        public string m_sOutputFilePath;
        private const bool m_bOwervriteExistingFile = true;
        [DllImport("user32", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern long GetParent(long hWnd);
        public string m_sDocFile;
        /// <summary>
        /// Expects these arguments in order: action, document path, output format, output path, one
        /// argument that is not read, and log path. Element 0 is the program path, so a convert
        /// call needs at least 7 elements; any other action returns false.
        /// </summary>
        public bool OneNoteHelperLoadCMD()
        {
            bool bResult = false;
            string[] cmdArgs;
            cmdArgs = Environment.GetCommandLineArgs();
            // Logging stays off until the log path argument is read, so argument errors reach only
            // the console.
            SetLogFilePath("no");
            if (cmdArgs.Length < 2)
            {
                MsgToConsole("OneNoteHelperLoadCMD(): Not enough quantity of arguments error!");
                return false;
            }
            m_sHelperAction = cmdArgs[1].ToLower();
            if (m_sHelperAction == m_sCONVERT)
            {
                if (cmdArgs.Length >= 7)
                {
                    this.m_sDocFile = cmdArgs[2];
                    m_sOutputFMT = cmdArgs[3].ToLower();
                    m_sOutputFilePath = cmdArgs[4];
                    SetLogFilePath(cmdArgs[6].ToLower());
                    bResult = true;
                }
                else
                {
                    MsgToConsole("OneNoteHelperLoadCMD(): Not enough quantity of arguments error! Recieved only " + cmdArgs.Length + " of 7.");
                    return false;
                }
            }
            SpannedMsgToLog("OneNoteHelperLoadCMD() succeed.");
            return bResult;
        }
        /// <summary>
        /// Passed as the quit callback for the COM server; it only logs and reports success.
        /// </summary>
        public bool OneNoteQuit(object x)
        {
            SpannedMsgToLog("OneNoteQuit() function succeed.");
            return true;
        }
        public bool ProcessOneNoteFile()
        {
            bool bResult = false;
            string OneNoteSection = string.Empty;
            string outputFilePath = m_sOutputFilePath;
            SpannedMsgToLog("ProcessOneNoteFile(): Attempt to process document file '" + m_sDocFile + "'.");
            if (!this.IsFileExists(ref m_sDocFile))
            {
                ErrorMsgToLog("ProcessOneNoteFile(): Unable to find file '" + m_sDocFile + "'.");
                return bResult;
            }
            else
            {
                string prefix = "OneNoteHelper";
                // OneNote opens the file returned here rather than m_sDocFile; it is deleted on
                // the read-failure exit, on the COM-creation-failure exit and at the normal end.
                string processingFile = GetProcessableDocumentFile(ref m_sDocFile, ref prefix);
                if (!CanReadTheFile(ref processingFile))
                {
                    ErrorMsgToLog("ProcessOneNoteFile(): Unable to read from file '" + processingFile + "'.");
                    RemoveFile(ref processingFile);
                    return bResult;
                }
                try
                {
                    string serverName = "OneNote.Application";
                    m_OneNoteApp = (Microsoft.Office.Interop.OneNote.Application)GetCOMServerObject(ref serverName, new CCommon.COMServerQuit(OneNoteQuit));
                }
                catch (Exception ex)
                {
                    ErrorMsgToLog("ProcessOneNoteFile(): 'OneNote.Application' instance creation failed! Exception message: '" + ex.Message + "'.");
                    RemoveFile(ref processingFile);
                    return false;
                }
                try
                {
                    SpannedMsgToLog("ProcessOneNoteFile(): Attempt to OpenHierarchy ('" + m_sDocFile + "')");
                    // OpenHierarchy returns the section ID that NavigateTo and Publish then use.
                    m_OneNoteApp.OpenHierarchy(processingFile, string.Empty, out OneNoteSection);
                }
                catch (Exception ex)
                {
                    ErrorMsgToLog("ProcessOneNoteFile(): Error in function 'onApplication.OpenHierarchy(...)', error message = '" + ex.Message + "'");
                    ReleaseCOMServerObject();
                    return false;
                }
                // Any existing output file is deleted first, and publishing targets a unique
                // temporary name derived from the output path.
                RemoveFile(ref outputFilePath);
                string TMPFileName;
                TMPFileName = CreateUnicueFileName(ref outputFilePath);
                try
                {
                    SpannedMsgToLog("ProcessOneNoteFile(): Attempt to call NavigateTo (...)");
                    m_OneNoteApp.NavigateTo(OneNoteSection, string.Empty, true);
                    long OCHWND;
                    long OCHWNDP;
                    // Walks two levels up from OneNote's current window handle and hides that
                    // ancestor; a failure here is only logged, and publishing still goes ahead.
                    OCHWND = GetParent(checked((long)m_OneNoteApp.Windows.CurrentWindow.WindowHandle));
                    OCHWNDP = GetParent(OCHWND);
                    ShowWindow((IntPtr)OCHWNDP, (int)ShowWindowCommands.Hide);
                }
                catch (Exception ex)
                {
                    ErrorMsgToLog("ProcessOneNoteFile(): Error in function 'onApplication.NavigateTo(...)', error message = '" + ex.Message + "'");
                }
                try
                {
                    SpannedMsgToLog("ProcessOneNoteFile(): Attempt to Publish ('" + TMPFileName + "')");
                    m_OneNoteApp.Publish(OneNoteSection, TMPFileName, Microsoft.Office.Interop.OneNote.PublishFormat.pfPDF);
                    // The result depends on moving the file onto the output path; if Publish
                    // throws, bResult stays false.
                    if (MoveFile(ref TMPFileName, ref outputFilePath))
                    {
                        bResult = true;
                    }
                    else
                    {
                        bResult = false;
                    }
                }
                catch (Exception ex)
                {
                    ErrorMsgToLog("ProcessOneNoteFile(): Error in function 'onApplication.Publish(...)', error message = '" + ex.Message + "'");
                }
                // Runs after the publish step whether or not it succeeded.
                ReleaseCOMServerObject();
                RemoveFile(ref processingFile);
                return bResult;
            }
        }
    }
}
