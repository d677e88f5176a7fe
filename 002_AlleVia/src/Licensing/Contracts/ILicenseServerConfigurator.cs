/*
 * Declares the duplex contract a configuration tool uses to read and set the server's logging,
 * inspect the network and the license repository, and add, remove, borrow or return licenses.
 * Callbacks arrive through ILicenseServerConfiguratorListener.
 */
using System;
using System.ServiceModel;
using System.Xml.Linq;

namespace AlleVia.Licensing.Contracts
{
    [ServiceContract(Name = "LicenseServerConfigurator", SessionMode = SessionMode.Required, CallbackContract = typeof(ILicenseServerConfiguratorListener))]
    public interface ILicenseServerConfigurator : ILicenseServerContract
    {
        /// <summary>
        /// OperationContract applies only to methods, so it sits on the getter, and the property is
        /// exposed as an operation named get_HasLicenses.
        /// </summary>
        bool HasLicenses
        {
            [OperationContract]
            get;
        }

        [OperationContract]
        bool SetLogStyle(bool logToFile, bool logByEvents, bool verboseLog);

        /// <summary>
        /// The blocking form and the Begin/End pair below map to the same operation name, so a
        /// caller can pick either style while the service needs only one implementation.
        /// </summary>
        [OperationContract]
        string GetNetworkAreaInfo();

        [OperationContract(AsyncPattern = true)]
        IAsyncResult BeginGetNetworkAreaInfo(AsyncCallback callback, object state);
        string EndGetNetworkAreaInfo(IAsyncResult asyncResult);

        [OperationContract]
        string[] GetNetworkComputers();

        [OperationContract]
        string GetLicenseRepositoryInfo();

        [OperationContract(AsyncPattern = true)]
        IAsyncResult BeginGetLicenseRepositoryInfo(AsyncCallback callback, object state);
        string EndGetLicenseRepositoryInfo(IAsyncResult asyncResult);

        /// <summary>
        /// The dump comes back as an XElement, so the whole repository content travels as one XML
        /// message, bounded by the binding's received-message size.
        /// </summary>
        [OperationContract(AsyncPattern = true)]
        IAsyncResult BeginGetLicenseRepositoryDump(AsyncCallback callback, object state);
        XElement EndGetLicenseRepositoryDump(IAsyncResult asyncResult);

        [OperationContract(AsyncPattern = true)]
        IAsyncResult BeginAssingComputers(AssignedComputersData data, AsyncCallback callback, object state);
        XElement EndAssingComputers(IAsyncResult asyncResult);

        [OperationContract(AsyncPattern = true)]
        IAsyncResult BeginAddLicenseFile(LicenseFileData data, AsyncCallback callback, object state);
        bool EndAddLicenseFile(IAsyncResult asyncResult);

        [OperationContract(AsyncPattern = true)]
        IAsyncResult BeginRemoveLicenseFile(LicenseFileData data, AsyncCallback callback, object state);
        bool EndRemoveLicenseFile(IAsyncResult asyncResult);

        [OperationContract(AsyncPattern = true)]
        IAsyncResult BeginBorrowLicense(BorrowLicenseData data, AsyncCallback callback, object state);
        bool EndBorrowLicense(IAsyncResult asyncResult);

        [OperationContract(AsyncPattern = true)]
        IAsyncResult BeginReturnLicense(string licenseId, AsyncCallback callback, object state);
        bool EndReturnLicense(IAsyncResult asyncResult);
    }
}
