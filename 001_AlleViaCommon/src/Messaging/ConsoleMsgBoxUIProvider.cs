namespace AlleVia.Common.Messaging
{
    #region Using Directives

    using System;
    using System.Windows.Forms;

    #endregion

    /// <summary>
    /// A message box UI provider that uses basic console IO.
    /// </summary>
    public class ConsoleMsgBoxUIProvider : IMsgBoxUIProvider
    {
        #region IMsgBoxUIProvider Members


        /// <summary>
        /// Never waits for input: the message is written as the type name, a space and the text,
        /// and Cancel is always returned, whatever buttons were asked for. A caller that branches
        /// on Yes or OK therefore takes its negative path under this provider.
        /// </summary>
        public DialogResult ShowMessage(string message, MSG.Buttons buttons, MSG.Type type, IWin32Window parent)
        {
            Console.WriteLine(type.ToString() + " " + message);
            return DialogResult.Cancel;
        }

        #endregion
    }
}
