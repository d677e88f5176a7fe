/*
 * Event data holding a setting's key, its current, expected and new values, and a Cancel flag that
 * handlers may set.
 */
namespace AlleVia.Common.Persistence
{
    public sealed class SettingValueConflictEventArgs : SettingValueEventArgs
    {
        public string CurrentValue { get; private set; }

        public string ExcpectedValue { get; private set; }

        public bool Cancel { get; set; }

        public SettingValueConflictEventArgs(string key, string currentValue, string exectedValue, string newValue)
            : base(key, newValue)
        {
            CurrentValue = currentValue;
            ExcpectedValue = exectedValue;
            Value = newValue;
        }
    }
}
