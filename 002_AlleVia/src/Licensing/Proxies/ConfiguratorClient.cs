/*
 * Wraps a named-pipe channel to the license server's configurator endpoint and implements the
 * members declared by ILicenseServerConfigurator by forwarding each call, blocking or Begin/End,
 * straight to Channel without changing arguments or results. Create is the only public way to
 * build one. It sets up the binding and a callback listener, and a private constructor hands both
 * to LicenseServerClientBase. Server callbacks reach the ConfiguratorListener instance given at
 * creation.
 */
using System;
using System.Xml.Linq;
using AlleVia.Licensing.Contracts;
using System.ServiceModel;
using System.ServiceModel.Channels;

namespace AlleVia.Licensing.Proxies
{
    public sealed class ConfiguratorClient : LicenseServerClientBase<ILicenseServerConfigurator>, ILicenseServerConfigurator
    {
        /// <summary>
        /// Named pipes reach only processes on the local machine, so the configurator must run on
        /// the server's computer.
        /// </summary>
        private const string LICENSE_SERVER_CONFIGURATOR_ADDRESS = @"net.pipe://localhost/LicenseServerConfigurator";

        /// <summary>
        /// Callbacks are not posted to the caller's synchronization context, so they run on pool
        /// threads even in a UI app. With Multiple concurrency several may run at once, so handlers
        /// must not touch UI controls directly or assume one call at a time.
        /// </summary>
        [CallbackBehavior(UseSynchronizationContext = false, ConcurrencyMode = ConcurrencyMode.Multiple)]
        private class ConfiguratorListener : LicenseServerListener, ILicenseServerConfiguratorListener { }

        public static ConfiguratorClient Create()
        {
            // All four timeouts share DEFAULT_TIMEOUT. The received-message ceiling is 10 * 1024 *
            // 1024 = 10,485,760 bytes, and a larger incoming message is rejected. The buffer size
            // comes separately from MAXIMUM_DATA_TRASFERED_SIZE.
            var serverBinding = new NetNamedPipeBinding() 
            { 
                OpenTimeout = DEFAULT_TIMEOUT, CloseTimeout = DEFAULT_TIMEOUT, 
                SendTimeout = DEFAULT_TIMEOUT, ReceiveTimeout = DEFAULT_TIMEOUT,
                MaxReceivedMessageSize = 10 * 1024 *1024,
                MaxBufferSize = MAXIMUM_DATA_TRASFERED_SIZE
            };

            // A fresh listener is created for each client, so callbacks from this connection reach
            // only this instance.
            return new ConfiguratorClient(new ConfiguratorListener(), serverBinding, new EndpointAddress(LICENSE_SERVER_CONFIGURATOR_ADDRESS)); 
        }

        private ConfiguratorClient(ILicenseServerConfiguratorListener listener) : base(listener) { }
        private ConfiguratorClient(ConfiguratorListener listener, Binding binding, EndpointAddress remoteAddress) : 
            base(listener, binding, remoteAddress) { }
        private ConfiguratorClient(ConfiguratorListener listener) : base(listener) { }

        /// <summary>
        /// Each call goes through the inherited Channel, so it blocks until the server answers or
        /// the send timeout elapses.
        /// </summary>
        public bool HasLicenses
        {
            get { return Channel.HasLicenses; }
        }

        public bool SetLogStyle(bool logToFile, bool logByEvents, bool verboseLog)
        {
            return Channel.SetLogStyle(logToFile, logByEvents, verboseLog);
        }

        public string[] GetNetworkComputers()
        {
            return Channel.GetNetworkComputers();
        }

        public string GetNetworkAreaInfo() 
        {
            return Channel.GetNetworkAreaInfo();
        }

        /// <summary>
        /// The Begin/End forwarders keep the pairing: the IAsyncResult returned here must be passed
        /// to the matching End method. That End method returns the result or rethrows the
        /// server-side failure.
        /// </summary>
        public IAsyncResult BeginGetNetworkAreaInfo(AsyncCallback callback, object state)
        {
            return Channel.BeginGetNetworkAreaInfo(callback, state);
        }

        public string EndGetNetworkAreaInfo(IAsyncResult asyncResult)
        {
            return Channel.EndGetNetworkAreaInfo(asyncResult);
        }

        public string GetLicenseRepositoryInfo()
        {
            return Channel.GetLicenseRepositoryInfo();
        }

        public IAsyncResult BeginGetLicenseRepositoryInfo(AsyncCallback callback, object state)
        {
            return Channel.BeginGetLicenseRepositoryInfo(callback, state);
        }

        public string EndGetLicenseRepositoryInfo(IAsyncResult asyncResult)
        {
            return Channel.EndGetLicenseRepositoryInfo(asyncResult);
        }

        public IAsyncResult BeginGetLicenseRepositoryDump(AsyncCallback callback, object state)
        {
            return Channel.BeginGetLicenseRepositoryDump(callback, state);
        }

        public XElement EndGetLicenseRepositoryDump(IAsyncResult asyncResult)
        {
            return Channel.EndGetLicenseRepositoryDump(asyncResult);
        }

        public IAsyncResult BeginAssingComputers(AssignedComputersData data, AsyncCallback callback, object state)
        {
            return Channel.BeginAssingComputers(data, callback, state);
        }

        public XElement EndAssingComputers(IAsyncResult asyncResult)
        {
            return Channel.EndAssingComputers(asyncResult);
        }

        public IAsyncResult BeginAddLicenseFile(LicenseFileData data, AsyncCallback callback, object state)
        {
            return Channel.BeginAddLicenseFile(data, callback, state);
        }

        public bool EndAddLicenseFile(IAsyncResult asyncResult)
        {
            return Channel.EndAddLicenseFile(asyncResult);
        }

        public IAsyncResult BeginRemoveLicenseFile(LicenseFileData data, AsyncCallback callback, object state)
        {
            return Channel.BeginRemoveLicenseFile(data, callback, state);
        }

        public bool EndRemoveLicenseFile(IAsyncResult asyncResult)
        {
            return Channel.EndRemoveLicenseFile(asyncResult);
        }

        public IAsyncResult BeginBorrowLicense(BorrowLicenseData data, AsyncCallback callback, object state)
        {
            return Channel.BeginBorrowLicense(data, callback, state);
        }

        public bool EndBorrowLicense(IAsyncResult asyncResult)
        {
            return Channel.EndBorrowLicense(asyncResult);
        }

        public IAsyncResult BeginReturnLicense(string licenseId, AsyncCallback callback, object state)
        {
            return Channel.BeginReturnLicense(licenseId, callback, state);
        }

        public bool EndReturnLicense(IAsyncResult asyncResult)
        {
            return Channel.EndReturnLicense(asyncResult);
        }
    }
}
