using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using System.Xml;
using AlleVia.Common.Asynchronous;
using AlleVia.Common.Base;
using AlleVia.Licensing.MultiServerClient.Data;

namespace AlleVia.Licensing
{
    /// <summary>
    /// Client of the local license server, reached through <see cref="Proxies.LicenseClient"/>.
    /// Every server call goes through <see cref="ClientBase.Run{TResult}(IFunction{TResult})"/>, so
    /// a server that cannot be reached refuses: false, null or an empty list.
    /// </summary>
    /// <remarks>
    /// The server holds one license path, its own address; it answers for the products of its
    /// license files.
    /// </remarks>
    public class Client : ClientBase, IMultiServerLicenseClient
    {
        private Proxies.LicenseClient proxy;

        public Client()
        {
            CreateClientProxy();
        }

        /// <summary>
        /// Null while no proxy could be created; then no request reaches a server.
        /// </summary>
        protected override Contracts.ILicenseServerContract ServerContract
        {
            get { return proxy; }
        }

        /// <summary>
        /// Creates the proxy and subscribes under <see cref="LicenseClient.IdentityId"/>. A failed
        /// subscription leaves a faulted proxy, whose calls fail at once.
        /// </summary>
        protected override void CreateClientProxy()
        {
            contractExtensions = Contracts.ContractExtensions.None;
            try
            {
                proxy = Proxies.LicenseClient.Create();
                proxy.RenewRequested += RenewLicense;
                proxy.SubscribeEvents(LicenseClient.IdentityId, out contractExtensions);
            }
            catch (Exception exception)
            {
                System.Diagnostics.Trace.TraceWarning("{0}: license server not reached: {1}", LRSNS, exception.Message);
            }
        }

        protected override void DestroyClientProxy()
        {
            if (proxy == null)
                return;
            try
            {
                if (proxy.State == CommunicationState.Opened)
                {
                    proxy.UnsubscribeEvents();
                    proxy.Close();
                }
                else
                    proxy.Abort();
            }
            catch (Exception)
            {
                proxy.Abort();
            }
            proxy = null;
        }

        public bool GetLicense(ProductId productId)
        {
            return GetLicense(productId, null);
        }

        /// <summary>
        /// Takes a license of the product for this identity.
        /// </summary>
        /// <param name="duration">License duration; null sends none.</param>
        /// <returns>true when the server granted the license.</returns>
        public bool GetLicense(ProductId productId, int? duration)
        {
            if (proxy == null)
                return false;
            return Run(new AsyncExecution<Contracts.GetLicenseData, bool>(proxy.BeginGetLicense, proxy.EndGetLicense, NewLicenseData(productId, duration)));
        }

        public bool ReleaseLicense(ProductId productId)
        {
            if (proxy == null)
                return false;
            return Run(new AsyncExecution<Contracts.GetLicenseData, bool>(proxy.BeginReleaseLicense, proxy.EndReleaseLicense, NewLicenseData(productId, null)), true);
        }

        /// <summary>
        /// Releases every license taken for this identity.
        /// </summary>
        public bool ReleaseAll()
        {
            if (proxy == null)
                return false;
            return Run(new AsyncExecution<string, bool>(proxy.BeginReleaseAll, proxy.EndReleaseAll, LicenseClient.IdentityId), true);
        }

        /// <summary>
        /// Whether a license of each product could be taken now, one answer per product in the same
        /// order; all false when the server cannot answer.
        /// </summary>
        public bool[] IsLicenseAvailable(params ProductId[] products)
        {
            bool[] available = null;
            if (proxy != null)
                available = Run(new AsyncExecution<Contracts.ProductId[], bool[]>(proxy.BeginIsLicenseAvailable, proxy.EndIsLicenseAvailable, products.Select(ToContract).ToArray()));
            return available ?? new bool[products.Length];
        }

        /// <summary>
        /// Whether the server's license files hold the product at all.
        /// </summary>
        public bool IsLicenseOffered(ProductId productId)
        {
            if (proxy == null)
                return false;
            return Run(new Function<Contracts.ProductId, bool>(proxy.IsLicenseOffered, ToContract(productId)));
        }

        public IEnumerable<ProductId> GetOfferedProductList()
        {
            if (proxy == null)
                return Enumerable.Empty<ProductId>();
            return FromContract(Run(new Function<Contracts.ProductId[]>(proxy.GetOfferedProductList)));
        }

        public IEnumerable<ProductId> GetTakenLicensesList()
        {
            if (proxy == null)
                return Enumerable.Empty<ProductId>();
            return FromContract(Run(new Function<string, Contracts.ProductId[]>(proxy.GetTakenLicensesList, LicenseClient.IdentityId)));
        }

        /// <summary>
        /// Details of a license taken for this identity; null when the server does not offer
        /// details or the license is not taken.
        /// </summary>
        public LicenseDetails GetTakenLicenseDetails(ProductId productId)
        {
            if (proxy == null || (contractExtensions & Contracts.ContractExtensions.LicenseDetails) == 0)
                return null;
            Contracts.LicenseDetails details = Run(new Function<string, Contracts.ProductId, Contracts.LicenseDetails>(proxy.GetTakenLicenseDetails, LicenseClient.IdentityId, ToContract(productId)));
            if (details == null)
                return null;
            return new LicenseDetails
            {
                ProductHash = productId.Hash,
                ProductName = details.ProductName,
                ProductVersion = details.ProductVersion,
                Customer = details.Customer,
                LicenseType = details.LicenseType,
                Expiration = details.Expiration,
                ComputerName = details.ComputerName
            };
        }

        #region IMultiServerLicenseClient Members

        /// <summary>
        /// The address of the license server; empty while there is no proxy.
        /// </summary>
        public string LicenseSearchPath
        {
            get { return proxy == null ? string.Empty : proxy.Endpoint.Address.Uri.ToString(); }
        }

        public IEnumerable<string> LicensePathList()
        {
            return LicenseSearchPath.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
        }

        public IEnumerable<ProductId> OfferedProductsByLicensePath(string licensePath)
        {
            return IsServerPath(licensePath) ? GetOfferedProductList() : Enumerable.Empty<ProductId>();
        }

        /// <summary>
        /// ProductData is not read: the server names the products itself.
        /// </summary>
        public LicensingData AllLicensingData(XmlDocument ProductData)
        {
            var available = LicensePathList().Select(path => AllLicenseDetailsBySearchPath(path)).ToList();
            var active = available.Select(paths =>
            {
                var activePaths = new LicensePathDetails { LicensePath = paths.LicensePath, Status = paths.Status };
                activePaths.LicenseDetails.AddRange(paths.LicenseDetails.Where(details => details.TotalInUse > 0));
                return activePaths;
            }).ToList();
            return new LicensingData { AvailableLicensePathsDetails = available, ActiveLicensePathsDetails = active };
        }

        public LicensePathDetails AllLicenseDetailsBySearchPath(string licensePath)
        {
            return AllLicenseDetailsBySearchPath(licensePath, null);
        }

        /// <summary>
        /// One LicenseDetails per offered product (only those of productHash, unless it is null);
        /// taken licenses carry the server's details and TotalInUse 1.
        /// </summary>
        public LicensePathDetails AllLicenseDetailsBySearchPath(string licensePath, string productHash)
        {
            var result = new LicensePathDetails { LicensePath = licensePath, Status = GetLicensePathStatus(licensePath) };
            if (result.Status != ELicensePathStatus.Online)
                return result;
            var taken = GetTakenLicensesList().ToList();
            foreach (ProductId productId in OfferedProductsByLicensePath(licensePath))
            {
                if (productHash != null && string.Compare(productHash, productId.Hash, StringComparison.InvariantCultureIgnoreCase) != 0)
                    continue;
                bool isTaken = taken.Contains(productId);
                LicenseDetails details = (isTaken ? GetTakenLicenseDetails(productId) : null)
                    ?? new LicenseDetails { ProductHash = productId.Hash, ProductVersion = productId.Version };
                details.TotalInUse = isTaken ? 1 : 0;
                details.LicensePathDetails = result;
                result.LicenseDetails.Add(details);
            }
            return result;
        }

        /// <summary>
        /// The client contract offers no borrowing; always false.
        /// </summary>
        public bool Borrow(string licensePath, ProductId Product, DateTime Period)
        {
            return false;
        }

        /// <summary>
        /// The client contract offers no borrowing; always false.
        /// </summary>
        public bool ReturnEarly(string licensePath, ProductId Product)
        {
            return false;
        }

        /// <summary>
        /// The client contract offers no assignment; always false.
        /// </summary>
        public bool Assign(string licensePath, ProductId Product, DateTime? FirstAssign)
        {
            return false;
        }

        /// <summary>
        /// The client contract offers no assignment; always false.
        /// </summary>
        public bool UnAssign(string licensePath, ProductId Product)
        {
            return false;
        }

        public bool IsLicensePathLocal(string licensePath)
        {
            Uri uri;
            return Uri.TryCreate(licensePath, UriKind.Absolute, out uri) && uri.IsLoopback;
        }

        public bool TestLicensePathConnection(string licensePath)
        {
            return IsServerPath(licensePath) && Run(new Function<bool>(proxy.IsAlive));
        }

        public ELicensePathStatus GetLicensePathStatus(string licensePath)
        {
            if (!IsServerPath(licensePath))
                return ELicensePathStatus.Unknown;
            return TestLicensePathConnection(licensePath) ? ELicensePathStatus.Online : ELicensePathStatus.Offline;
        }

        #endregion

        private bool IsServerPath(string licensePath)
        {
            return proxy != null && string.Equals(licensePath, LicenseSearchPath, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// The server asks to renew a license it granted; the request is sent again without UI.
        /// </summary>
        private void RenewLicense(object sender, Proxies.LicenseClient.RenewRequestEventArgs e)
        {
            Run(new AsyncExecution<Contracts.GetLicenseData, bool>(proxy.BeginGetLicense, proxy.EndGetLicense, e.Data), true);
        }

        private static Contracts.GetLicenseData NewLicenseData(ProductId productId, int? duration)
        {
            return new Contracts.GetLicenseData { ProductId = ToContract(productId), IdentityId = LicenseClient.IdentityId, Duration = duration };
        }

        private static Contracts.ProductId ToContract(ProductId productId)
        {
            return new Contracts.ProductId(productId.Hash, productId.Version);
        }

        private static IEnumerable<ProductId> FromContract(Contracts.ProductId[] productIds)
        {
            return (productIds ?? new Contracts.ProductId[0]).Select(productId => new ProductId(productId.Hash, productId.Version)).ToList();
        }
    }
}
