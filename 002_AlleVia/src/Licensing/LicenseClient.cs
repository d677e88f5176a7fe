/*
 * Holds one process-wide Client, created on first use under a lock, along with the identity string
 * it should use. The identity can be changed only before that Client exists. Once Init or either
 * Instance property has run, later sets are ignored without any error.
 */
using System;

namespace AlleVia.Licensing
{
    public static class LicenseClient
    {
        private static object locker = new object();
        private static string identityId = null;
        private static Client instance = null;

        /// <summary>
        /// The internal getter joins machine name and user name with no separator and caches the
        /// result. For example, PC01 and ann give PC01ann. It takes no lock.
        /// </summary>
        public static string IdentityId
        {
            internal get
            {
                if (LicenseClient.identityId == null)
                    LicenseClient.identityId = Environment.MachineName + Environment.UserName;
                return LicenseClient.identityId;
            }
            set
            {
                lock (LicenseClient.locker)
                {
                    if (LicenseClient.instance != null)
                        return;
                    LicenseClient.identityId = value;
                }
            }
        }

        public static Client Instance
        {
            get
            {
                LicenseClient.Init();
                return LicenseClient.instance;
            }
        }

        public static IMultiServerLicenseClient Instance2
        {
            get
            {
                LicenseClient.Init();
                return LicenseClient.instance;
            }
        }

        public static void Init()
        {
            LicenseClient.Init<Client>();
        }

        /// <summary>
        /// Only the first Init call chooses the concrete type. A later Init&lt;Other&gt;() returns
        /// without replacing the existing instance, so both Instance properties keep handing out
        /// the first object.
        /// </summary>
        public static void Init<TClient>() where TClient : Client, new()
        {
            lock (LicenseClient.locker)
            {
                if (LicenseClient.instance != null)
                    return;
                LicenseClient.instance = new TClient();
                LicenseClient.Initialize();
            }
        }

        private static void Initialize()
        {
        }
    }
}
