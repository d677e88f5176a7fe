namespace PartCompare.Application.Interfaces
{
    /// <summary>
    /// Saves and loads its own values in a settings storage.
    /// </summary>
    public interface IStorable
    {
        void Save(ISettingsStorage settingsStorage);
        void Load(ISettingsStorage settingsStorage);
    }
}
