/*
 * Starts the panel's Windows Forms loop on its main form, passing the command-line arguments.
 */
using System;
using System.Windows.Forms;

namespace PanelForm
{
    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            Application.Run(new BriveriaWebStorage(args));
        }
    }
}
