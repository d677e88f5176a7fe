using System;

namespace PartCompare.Application.Interfaces
{
    /// <summary>
    /// Named values kept between sessions.
    /// </summary>
    public interface ISettingsStorage : IDisposable
    {
        T Get<T>(string key, T @default = default(T));
        void Put<T>(string key, T value);
    }
}
