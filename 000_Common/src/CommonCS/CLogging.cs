/*
 * Writes diagnostic messages to the console or appends them to a UTF-8 log file, one indented line
 * per message. The span helpers wrap the text in HTML markup, shown in red for errors, and then
 * send it through the same file writer.
 */
using System;
using Microsoft.VisualBasic;
using System.IO;

namespace OneNoteHelper
{
    public class CLogging
    {
        /// <summary>
        /// Stays null until SetLogFilePath is called; the values "no" and "*" turn file logging
        /// off.
        /// </summary>
        private string m_sLogFilePath = null;
        public CLogging()
        {
        }
        public void _Log(string logMessage, TextWriter w)
        {
            w.WriteLine("  {0}", logMessage);
        }
        public void SetLogFilePath(string str)
        {
            this.m_sLogFilePath = str;
        }
        public void MsgToConsole(string msg)
        {
            Console.WriteLine(msg);
        }
        public void TextMsgToLog(string msg)
        {
            if ((m_sLogFilePath == "no") || (m_sLogFilePath == "*"))
            {
                return;
            }
            try
            {
                using (var wLog = new StreamWriter(m_sLogFilePath, true, System.Text.Encoding.UTF8))
                {
                    _Log(msg, wLog);
                }
            }
            catch (Exception)
            {
            }
        }
        public void SpannedMsgToLog(string msg)
        {
            TextMsgToLog("<span>" + msg + "</span>");
        }
        public void ErrorMsgToLog(string msg)
        {
            TextMsgToLog("<span style=\"background-color:#ff0000;color:#FFFFFF;\">" + msg + "</span>");
        }
    }
}
