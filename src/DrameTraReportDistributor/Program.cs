/*
 * Starts the Windows Forms message loop with frmSageProductDetection as its main form.
 */
using System;
using System.Windows.Forms;

namespace DrameTra.ReportDistributor
{
    static class Program
    {
        [STAThread]
        static void Main()
        {
            Application.Run(new frmSageProductDetection());
        }
    }
}
