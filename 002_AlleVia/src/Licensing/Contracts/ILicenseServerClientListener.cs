/*
 * Callback contract for licensing clients: it adds a one-way license renewal request to the
 * inherited log callback.
 */
using System.ServiceModel;

namespace AlleVia.Licensing.Contracts
{
    [ServiceContract(Name = "LicenseServerClient", SessionMode = SessionMode.Required)]
    public interface ILicenseServerClientListener : ILicenseServerListener
    {
        [OperationContract(IsOneWay = true)]
        void RenewLicenseRequest(GetLicenseData data);
    }
}
