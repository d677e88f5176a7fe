/*
 * Shows messages in a standard Windows Forms message box owned by the given parent, with
 * MSG.ApplicationName as the caption. It translates MSG.Buttons and MSG.Type into the matching
 * MessageBoxButtons and MessageBoxIcon, and returns the user's DialogResult unchanged.
 */
namespace AlleVia.Common.Messaging
{
    using System;
    using System.Windows.Forms;

    public class SystemMsgBoxUIProvider : IMsgBoxUIProvider
    {
        public DialogResult ShowMessage(string message, MSG.Buttons buttons, MSG.Type type, IWin32Window parent)
        {
            return MessageBox.Show(parent, message, MSG.ApplicationName, ToMessageBoxButtons(buttons), ToMessageBoxIcon(type));
        }

        /// <summary>
        /// Any unmatched value falls back to a plain OK button.
        /// </summary>
        private MessageBoxButtons ToMessageBoxButtons(MSG.Buttons buttons)
        {
            switch (buttons)
            {
                case MSG.Buttons.OK: return MessageBoxButtons.OK;
                case MSG.Buttons.OK_CANCEL: return MessageBoxButtons.OKCancel;
                case MSG.Buttons.YES_NO: return MessageBoxButtons.YesNo;
                case MSG.Buttons.YES_NO_CANCEL: return MessageBoxButtons.YesNoCancel;
                case MSG.Buttons.ABORT_RETRY_IGNORE: return MessageBoxButtons.AbortRetryIgnore;
                default: return MessageBoxButtons.OK;
            }
        }

        /// <summary>
        /// INFO, WARNING and ERROR map to Asterisk, Exclamation and Hand; any other value gets
        /// Asterisk.
        /// </summary>
        private MessageBoxIcon ToMessageBoxIcon(AlleVia.Common.Messaging.MSG.Type type)
        {
            switch (type)
            {
                case MSG.Type.INFO: return MessageBoxIcon.Asterisk;
                case MSG.Type.WARNING: return MessageBoxIcon.Exclamation;
                case MSG.Type.ERROR: return MessageBoxIcon.Hand;
                default: return MessageBoxIcon.Asterisk;
            }
        }
    }
}
