/*
 * Client proxy for the license service over a local named pipe with a duplex callback channel.
 * Create builds the binding and a private listener. The constructor subscribes to that listener,
 * so a renew request pushed by the service is raised again as this client's RenewRequested event,
 * with this client as sender. Contract members forward straight to the WCF Channel. Get, release,
 * release-all and availability checks use the Begin/End pattern, so each Begin needs its End
 * called with the returned IAsyncResult; the list and detail queries block until they complete.
 */
using System;
using System.ServiceModel;



namespace AlleVia.Licensing.Proxies
{
  using AlleVia.Licensing.Contracts;
  public sealed class LicenseClient : LicenseServerClientBase<ILicenseServerClient>, ILicenseServerClient
  {
    private const string LICENSE_SERVER_CLIENT_ADDRESS = "net.pipe://localhost/LicenseServerClient";

    public class RenewRequestEventArgs : EventArgs
    {
      public GetLicenseData Data { get; private set; }

      public RenewRequestEventArgs(GetLicenseData data)
      {
        Data = data;
      }
    }


    /// <summary>
    /// Callbacks do not use the caller's synchronization context, and Multiple concurrency lets
    /// several run at once. RenewRequested handlers may therefore run at the same time on non-UI
    /// threads.
    /// </summary>
    [CallbackBehavior(UseSynchronizationContext = false, ConcurrencyMode = ConcurrencyMode.Multiple)]
    private class LicenseClientListener : LicenseServerListener, ILicenseServerClientListener
    {
      /// <summary>
      /// The empty delegate means the event always has a handler, so it can be raised without a
      /// null check.
      /// </summary>
      public event EventHandler<RenewRequestEventArgs> LicenseRenewRequested = delegate { };


      #region ILicenseServerClientListener Members

      public void RenewLicenseRequest(GetLicenseData data)
      {
        LicenseRenewRequested(this, new RenewRequestEventArgs(data));
      }

      #endregion
    }


    public static LicenseClient Create()
    {
      // Opening, closing, sending and receiving each time out after DEFAULT_TIMEOUT (5 seconds).
      // Buffers and messages are capped at MAXIMUM_DATA_TRASFERED_SIZE (10,485,760 bytes).
      var binding = new NetNamedPipeBinding() {
        OpenTimeout = DEFAULT_TIMEOUT,
        CloseTimeout = DEFAULT_TIMEOUT,
        SendTimeout = DEFAULT_TIMEOUT,
        ReceiveTimeout = DEFAULT_TIMEOUT,
        MaxBufferSize = MAXIMUM_DATA_TRASFERED_SIZE,
        MaxReceivedMessageSize = MAXIMUM_DATA_TRASFERED_SIZE,
        };

      return new LicenseClient(new LicenseClientListener(), binding, new EndpointAddress(LICENSE_SERVER_CLIENT_ADDRESS));
    }


    /// <summary>
    /// The constructor is private, so instances come only from Create, which pairs each client with
    /// its own new listener.
    /// </summary>
    private LicenseClient(LicenseClientListener listener, System.ServiceModel.Channels.Binding binding, EndpointAddress remoteAddress)
      : base(listener, binding, remoteAddress)
    {
      // Without this subscription, renew callbacks from the service would reach the private
      // listener but never this client's RenewRequested subscribers.
      listener.LicenseRenewRequested += RenewLicense;  // Bridging events from the listener callbacks to the event API of this client class
    }


    public event EventHandler<RenewRequestEventArgs> RenewRequested = delegate { };

    #region ILicenseServerClient Members

    public IAsyncResult BeginGetLicense(GetLicenseData data, AsyncCallback callback, object state)
    {
      return Channel.BeginGetLicense(data, callback, state);
    }

    public bool EndGetLicense(IAsyncResult asyncResult)
    {
      return Channel.EndGetLicense(asyncResult);
    }

    public IAsyncResult BeginReleaseLicense(GetLicenseData data, AsyncCallback callback, object state)
    {
      return Channel.BeginReleaseLicense(data, callback, state);
    }

    public bool EndReleaseLicense(IAsyncResult asyncResult)
    {
      return Channel.EndReleaseLicense(asyncResult);
    }

    public IAsyncResult BeginReleaseAll(string identityId, AsyncCallback callback, object state)
    {
      return Channel.BeginReleaseAll(identityId, callback, state);
    }

    public bool EndReleaseAll(IAsyncResult asyncResult)
    {
      return Channel.EndReleaseAll(asyncResult);
    }

    public bool IsLicenseOffered(ProductId productId)
    {
      return Channel.IsLicenseOffered(productId);
    }

    public ProductId[] GetTakenLicensesList(string identityId)
    {
      return Channel.GetTakenLicensesList(identityId);    
    }

    public ProductId[] GetOfferedProductList()
    {
      return Channel.GetOfferedProductList(); 
    }

    public LicenseDetails GetTakenLicenseDetails(string identityId, ProductId productId)
    {
      return Channel.GetTakenLicenseDetails(identityId, productId);
    }

    public IAsyncResult BeginIsLicenseAvailable(ProductId[] products, AsyncCallback callback, object state)
    {
      return Channel.BeginIsLicenseAvailable(products, callback, state);
    }

    public bool[] EndIsLicenseAvailable(IAsyncResult asyncResult)
    {
      return Channel.EndIsLicenseAvailable(asyncResult);
    }

    #endregion


    /// <summary>
    /// Passes the same event args on unchanged, but with this client as sender instead of the
    /// listener.
    /// </summary>
    private void RenewLicense(object sender, RenewRequestEventArgs data)
    {
      RenewRequested(this, data);
    }
  }
}
