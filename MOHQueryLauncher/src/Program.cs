/*
 * Runs a ServerList window as the main form until it closes.
 */
using System;
using System.Windows.Forms;

namespace MOHQueryLauncher
{
    internal static class Program
    {
        [STAThread]
        private static void Main()
        {
            Application.Run(new ServerList());
        }
    }
}
