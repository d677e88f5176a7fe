/*
 * Holds the base contract every licensing channel shares: a liveness check, event subscription,
 * read-only logging and company settings, plus flags telling the client which optional server
 * features exist.
 */
using System;
using System.ServiceModel;

namespace AlleVia.Licensing.Contracts
{
    [Flags]
    public enum ContractExtensions
    {
        None = 0x0,
        LicenseDetails = 0x1
    }

    [ServiceContract(Name = "LicenseServerContract", SessionMode = SessionMode.Required, CallbackContract = typeof(ILicenseServerListener))]
    public interface ILicenseServerContract
    {
        /// <summary>
        /// ClientBase's keep-alive timer calls this every 30 seconds while KeepAlive is on.
        /// </summary>
        [OperationContract]
        bool IsAlive();

        [OperationContract]
        void SubscribeEvents(string identityId, out ContractExtensions extensions);

        [OperationContract]
        void UnsubscribeEvents();

        bool LogToFile
        {
            [OperationContract]
            get;
        }

        bool LogByEvents
        {
            [OperationContract]
            get;
        }

        bool VerboseLog 
        {
            [OperationContract]
            get;
        }

        string Company
        {
            [OperationContract]
            get;
        }
    }
}
