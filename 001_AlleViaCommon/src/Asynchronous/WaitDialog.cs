using System;
using System.Drawing;
using System.Windows.Forms;
using AlleVia.Common.Extensions;

namespace AlleVia.Common.Asynchronous
{
    /// <summary>
    /// Modal dialog shown while an asynchronous execution runs; the caption is its Text.
    /// </summary>
    public class WaitDialog : Form
    {
        /// <summary>
        /// How often the dialog looks whether the execution has ended, in milliseconds.
        /// </summary>
        private const int POLL_INTERVAL = 100;

        public WaitDialog()
        {
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            ControlBox = false;
            ShowInTaskbar = false;
            ClientSize = new Size(300, 40);
            Controls.Add(new ProgressBar { Style = ProgressBarStyle.Marquee, Dock = DockStyle.Fill });
        }

        /// <summary>
        /// Starts the execution and shows the dialog until it has ended; the dialog is not shown
        /// when the execution ends at once. Exceptions of the execution reach the caller.
        /// </summary>
        public TResult RunAsync<TResult>(IAsyncExecution<TResult> asyncExecution)
        {
            asyncExecution.ThrowIfNull(nameof(asyncExecution));
            IAsyncResult asyncResult = asyncExecution.BeginExecute(null, null);
            if (!asyncResult.IsCompleted)
            {
                // Polling on the UI thread closes the dialog even when the execution ends before
                // the dialog has a handle.
                using (Timer timer = new Timer { Interval = POLL_INTERVAL })
                {
                    timer.Tick += (sender, e) => { if (asyncResult.IsCompleted) Close(); };
                    timer.Start();
                    ShowDialog();
                }
            }
            return asyncExecution.EndExecute(asyncResult);
        }
    }
}
