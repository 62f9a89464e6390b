/*
 * Runs Form1 on a single-threaded apartment thread until that form closes.
 */
using System;
using System.Windows.Forms;

namespace eDrawingsX64Helper
{
    static class Program
    {
        [STAThread]
        static void Main() {
            Application.Run(new Form1());
        }
    }
}
