/*
 * Base callback contract: the server pushes log lines to the client one-way, without awaiting a
 * reply.
 */
using System.ServiceModel;

namespace AlleVia.Licensing.Contracts
{
    [ServiceContract(Name = "LicenseServerContract", SessionMode = SessionMode.Required)]
    public interface ILicenseServerListener
    {
        [OperationContract(IsOneWay = true)]
        void LogEvent(string logText);
    }
}
