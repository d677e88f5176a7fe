using System;

namespace AlleVia.Common
{
    /// <summary>
    /// One process-wide instance of T, created on first use through T's private parameterless
    /// constructor.
    /// </summary>
    public class Singleton<T> where T : class
    {
        private static readonly object _sync = new object();
        private static T _instance;

        /// <summary>
        /// Raised once, just before the instance is created.
        /// </summary>
        public static event EventHandler InstanceCreating;

        public static T Instance
        {
            get
            {
                if (_instance == null)
                {
                    lock (_sync)
                    {
                        if (_instance == null)
                        {
                            if (InstanceCreating != null) InstanceCreating(typeof(T), EventArgs.Empty);
                            _instance = (T)Activator.CreateInstance(typeof(T), true);
                        }
                    }
                }
                return _instance;
            }
        }
    }
}
