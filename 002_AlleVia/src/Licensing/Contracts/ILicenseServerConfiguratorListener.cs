using System.ServiceModel;

namespace AlleVia.Licensing.Contracts
{
    /// <summary>
    /// Callback contract of the configurator; it adds nothing to the base listener.
    /// </summary>
    [ServiceContract(Name = "LicenseServerConfigurator", SessionMode = SessionMode.Required)]
    public interface ILicenseServerConfiguratorListener : ILicenseServerListener
    {
    }
}
