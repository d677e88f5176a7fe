namespace AlleVia.Common.Messaging
{
    using System.Windows.Forms;

    /// <summary>
    /// Shows the messages of MSG to the user.
    /// </summary>
    public interface IMsgBoxUIProvider
    {
        DialogResult ShowMessage(string message, MSG.Buttons buttons, MSG.Type type, IWin32Window parent);
    }
}
