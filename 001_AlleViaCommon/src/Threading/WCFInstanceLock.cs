/*
 * Lets one process on the machine act as the first instance for a given hash and forwards later
 * instances' arguments to it. TryAcquireOrNotifyFirstInstanceLock creates a named mutex, and the
 * process that creates it hosts a named-pipe WCF service. Every later process finds the mutex
 * already existing and calls that service instead, which raises SecondInstanceStarted in the first
 * process. The mutex is never owned: keeping its handle open until Dispose is what marks the first
 * instance.
 */
namespace AlleVia.Common.Threading
{
    using AlleVia.Common.Base;
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Threading;
    using System.ServiceModel;

    /// <summary>
    /// Zámek pro globální synchronizaci. Vždy je nutné instanci uvolnit!
    /// </summary>
    public sealed class WCFInstanceLock : IDisposable
    {
        [ServiceContract(Name = INSTANCE_LOCK_CONTRACT_NAME, Namespace = "http://schemas.allevia.cz/common/2013/11")]
        private interface IInstanceLockOperationContract
        {
            [OperationContract]
            void SecondInstanceStarted(String[] args);
        }

        /// <summary>
        /// InstanceContextMode.Single lets the host use the one object passed to ServiceHost.
        /// ConcurrencyMode.Multiple means simultaneous calls reach the event on separate service
        /// threads.
        /// </summary>
        [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, IncludeExceptionDetailInFaults = true, ConcurrencyMode = ConcurrencyMode.Multiple, AddressFilterMode = AddressFilterMode.Any)]
        private class InstanceLockService : IInstanceLockOperationContract
        {
            private WCFInstanceLock instanceLock;

            public InstanceLockService(WCFInstanceLock instanceLock)
            {
                this.instanceLock = instanceLock;
            }

            public void SecondInstanceStarted(String[] args)
            {
                instanceLock.SecondInstanceStarted(instanceLock, new AlleVia.Common.Base.EventArgs<String[]>(args));
            }
        }

        private const string INSTANCE_LOCK_CONTRACT_NAME = "common.instancelock.contract";
        
        private const string INSTANCE_LOCK_BASE_ADDRESS = "net.pipe://localhost/common/instance.lock";
        
        private ServiceHost service;
        
        private Mutex locker;

        private String mutexHash;

        public bool IsFirstInstance { get; private set; }

        /// <summary>
        /// Starting with an empty delegate lets InstanceLockService raise the event without a null
        /// check.
        /// </summary>
        public event EventHandler<AlleVia.Common.Base.EventArgs<String[]>> SecondInstanceStarted = delegate { };

        public WCFInstanceLock (String hash)
        {
            mutexHash = "mutex" + hash;
        }

        private bool TryExecuteServiceMethod(Action<IInstanceLockOperationContract> method)
        {
            IClientChannel channel = null;            

            try
            {
                var client = ChannelFactory<IInstanceLockOperationContract>.CreateChannel(new NetNamedPipeBinding(), new EndpointAddress(INSTANCE_LOCK_BASE_ADDRESS + '.' + mutexHash + '/' + INSTANCE_LOCK_CONTRACT_NAME));
                channel = (IClientChannel)client;
                channel.Open();

                method(client);
                
                channel.Close();

                return true;
            }
            catch (Exception ex)
            {
                // Any failure, such as no listener on the pipe, is swallowed. The channel is
                // aborted rather than closed, and the method returns false.
                if (channel != null) channel.Abort();
            }

            return false;
        }        

        private void CloseService()
        {
            if (service == null) return;

            try
            {
                service.Close();
            }
            catch
            {
                service.Abort();
            }
            finally
            {
                service = null;
            }
        }

        public bool TryAcquireOrNotifyFirstInstanceLock(String[] args)
        {
            bool createdNew = false;
            try
            {
                // createdNew is true only in the process that creates the named mutex; other
                // processes just open the existing one.
                locker = new Mutex(initiallyOwned: false, name: mutexHash, createdNew: out createdNew);

                if (createdNew)
                {                    
                    service = new ServiceHost(new InstanceLockService(this), new Uri(INSTANCE_LOCK_BASE_ADDRESS + '.' + mutexHash));

                    service.AddServiceEndpoint(typeof(IInstanceLockOperationContract), new NetNamedPipeBinding(), INSTANCE_LOCK_CONTRACT_NAME);
                    service.Open();
                }
                else
                    TryExecuteServiceMethod((IInstanceLockOperationContract contract) => contract.SecondInstanceStarted(args));
            }
            catch
            {
                CloseService();
            }

            // The result is createdNew itself, so it stays true even if hosting the service threw
            // and the host was closed.
            return IsFirstInstance = createdNew;
        }

        public void Dispose()
        {   
            // No ReleaseMutex is needed because the mutex was never owned. Closing the handle lets
            // the named mutex go away once no process holds one, so the next launch becomes first.
            if (locker != null) locker.Close();
            CloseService();
        }
    }
}
