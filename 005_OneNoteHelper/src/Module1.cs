/*
 * Entry point, which runs on a single-threaded apartment thread for the COM calls. It loads the
 * arguments, processes the file if they load, then calls CloseHelperApp with the result and also
 * calls it with false.
 */
using System;
using Microsoft.VisualBasic;

namespace OneNoteHelper
{
    internal sealed class Module1
    {
        [STAThread]
        public static void Main()
        {
            var mainOBj = new COneNoteProcessor();
            bool bOverallResult = false;
            if (mainOBj.OneNoteHelperLoadCMD())
            {
                bOverallResult = mainOBj.ProcessOneNoteFile();
                mainOBj.CloseHelperApp(bOverallResult);
            }
            mainOBj.CloseHelperApp(false);
        }
    }
}
