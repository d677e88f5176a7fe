/*
 * Shared base for duplex WCF proxies of the license service. At construction it sets a 10-second
 * operation timeout on the channel, and the constructors that take a LicenseServerListener pass
 * that listener's log callbacks on to this class's LogReceived event. The common contract members
 * forward to the channel. Subscribe and unsubscribe shorten the timeout to 5 seconds for their own
 * call and then set it back to 10.
 */
using System;
using System.ServiceModel;

using AlleVia.Licensing.Contracts;


namespace AlleVia.Licensing.Proxies
{
  public abstract class
            LicenseServerClientBase<TContract> : DuplexClientBase<TContract>, ILicenseServerContract
              where TContract : class, ILicenseServerContract
  {
    /// <summary>
    /// 5 seconds; used by derived bindings and for the subscribe and unsubscribe calls.
    /// </summary>
    protected static readonly TimeSpan DEFAULT_TIMEOUT = new TimeSpan(0, 0, 5);
    /// <summary>
    /// 10 seconds; the timeout for ordinary calls.
    /// </summary>
    protected static readonly TimeSpan DEFAULT_OPERATION_TIMEOUT = new TimeSpan(0, 0, 10);

    /// <summary>
    /// 10 × 1024 × 1024 = 10,485,760 bytes.
    /// </summary>
    protected const int MAXIMUM_DATA_TRASFERED_SIZE = (1024 * 1024 * 10);

    public class LogReceivedEventArgs : EventArgs
    {
      public string LogText { get; private set; }

      public LogReceivedEventArgs(string text)
      {
        LogText = text;
      }
    }


    [CallbackBehavior(UseSynchronizationContext = false, ConcurrencyMode = ConcurrencyMode.Multiple)]
    protected class LicenseServerListener : ILicenseServerListener
    {
      public event EventHandler<LogReceivedEventArgs> LogReceived = delegate { };

      public void LogEvent(string logText)
      {
        LogReceived(this, new LogReceivedEventArgs(logText));
      }
    }


    public event EventHandler<LogReceivedEventArgs> LogReceived = delegate { };


    /// <summary>
    /// This overload takes a plain ILicenseServerListener and does not connect LogReceived, so only
    /// the LicenseServerListener overloads pass log callbacks on.
    /// </summary>
    protected LicenseServerClientBase(ILicenseServerListener listener)
      : base(listener)
    {
      OperationTimeout = DEFAULT_OPERATION_TIMEOUT;
    }

    protected LicenseServerClientBase(LicenseServerListener listener, System.ServiceModel.Channels.Binding binding, EndpointAddress remoteAddress)
      : base(listener, binding, remoteAddress)
    {
      OperationTimeout = DEFAULT_OPERATION_TIMEOUT;
      listener.LogReceived += (source, e) => LogReceived(source, e);
    }

    protected LicenseServerClientBase(LicenseServerListener listener)
      : base(listener)
    {
      OperationTimeout = DEFAULT_OPERATION_TIMEOUT;
      listener.LogReceived += (source, e) => LogReceived(source, e);
    }

    /// <summary>
    /// Write-only. The value goes to the channel's IContextChannel.OperationTimeout and applies to
    /// calls made afterwards.
    /// </summary>
    protected TimeSpan OperationTimeout
    {
      set
      {
        ((IContextChannel)Channel).OperationTimeout = value;
      } 
    }


    #region ILicenseServerContract Members

    public void SubscribeEvents(string identityId, out ContractExtensions extensions)
    {
      // The null check runs before the timeout is changed or any channel call is made.
      if (identityId == null) throw new ArgumentNullException("identityId");

      // If the channel call throws, the restore below is skipped, and later calls keep the
      // 5-second timeout.
      OperationTimeout = DEFAULT_TIMEOUT;

      Channel.SubscribeEvents(identityId, out extensions);
      OperationTimeout = DEFAULT_OPERATION_TIMEOUT;
    }

    public void UnsubscribeEvents()
    {
      OperationTimeout = DEFAULT_TIMEOUT;
      Channel.UnsubscribeEvents();
      OperationTimeout = DEFAULT_OPERATION_TIMEOUT;
    }

    public bool IsAlive()
    {
      return Channel.IsAlive();
    }

    /// <summary>
    /// Each getter reads through the channel on every access; nothing is cached here.
    /// </summary>
    public bool LogToFile { get { return Channel.LogToFile; } }
    public bool LogByEvents { get { return Channel.LogByEvents; } }
    public bool VerboseLog { get { return Channel.VerboseLog; } }
    public string Company { get { return Channel.Company; } }
    #endregion
  }
}
