/*
 * Event data with a fixed setting key, plus a value and a Handled flag that handlers may
 * overwrite.
 */
using System;

namespace AlleVia.Common.Persistence
{
    public class SettingValueEventArgs : EventArgs
    {
        public string Key { get; private set; }

        public string Value { get; set; }

        public bool Handled { get; set; }

        public SettingValueEventArgs(string key, string value)
        {
            Key = key;
            Value = value;
        }
    }
}
