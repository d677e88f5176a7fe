/*
 * Declares the duplex service contract a licensing client uses to query offered and taken licenses
 * and to take or release them. The server calls back through ILicenseServerClientListener, and
 * IsAlive, SubscribeEvents and the other shared members come from ILicenseServerContract.
 */
using System;
using System.ServiceModel;

namespace AlleVia.Licensing.Contracts
{
    [ServiceContract(Name = "LicenseServerClient", SessionMode = SessionMode.Required, CallbackContract = typeof(ILicenseServerClientListener))]
    public interface ILicenseServerClient : ILicenseServerContract
    {
        [OperationContract]
        bool IsLicenseOffered(ProductId productId);

        [OperationContract]
        ProductId[] GetTakenLicensesList(string identityId);

        [OperationContract]
        ProductId[] GetOfferedProductList();
        
        [OperationContract]
        LicenseDetails GetTakenLicenseDetails(string identityId, ProductId productId);

        /// <summary>
        /// With AsyncPattern the Begin/End pair forms one operation, and EndGetLicense must be
        /// given the IAsyncResult that BeginGetLicense returned; that is why the End methods carry
        /// no attribute of their own.
        /// </summary>
        [OperationContract(AsyncPattern=true)]
        IAsyncResult BeginGetLicense(GetLicenseData data, AsyncCallback callback, object state);
        bool EndGetLicense(IAsyncResult asyncResult);

        [OperationContract(AsyncPattern = true)]
        IAsyncResult BeginReleaseLicense(GetLicenseData data, AsyncCallback callback, object state);
        bool EndReleaseLicense(IAsyncResult asyncResult);

        [OperationContract(AsyncPattern=true)]
        IAsyncResult BeginReleaseAll(string identityId, AsyncCallback callback, object state);
        bool EndReleaseAll(IAsyncResult asyncResult);

        [OperationContract(AsyncPattern=true)]
        IAsyncResult BeginIsLicenseAvailable(ProductId[] products, AsyncCallback callback, object state);
        bool[] EndIsLicenseAvailable(IAsyncResult asyncResult);
    }
}
