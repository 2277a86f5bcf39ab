/*
 * Reports exceptions to the user in modal, OK-only warning dialogs titled "Error Occurred".
 */
using System;
using System.Windows.Forms;

namespace DrameTra.ReportDistributor
{
    static class ErrorHandler
    {
        public static void Show(Exception ex)
        {
            MessageBox.Show(ex.Message, "Error Occurred", MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        public static void ShowWithInner(string message, Exception inner)
        {
            // The caller's message comes first, then a blank line and an "Error details:" heading
            // above the inner exception's message.
            MessageBox.Show(message + Environment.NewLine + Environment.NewLine + "Error details:" + Environment.NewLine + inner.Message, 
                            "Error Occurred", MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }
    }
}
