using SolidEdge.Framework.Interop;
using System;

namespace PartCompare.Application
{
    /// <summary>
    /// Enable or Disable PDM Events.
    /// </summary>
    /// <seealso cref="System.IDisposable" />
    public class EnableDisablePDMEvent : IDisposable
    {
        /// <summary>
        /// The client identifier for SEEC
        /// </summary>
        public const string SEECClient = "SEECClient";

        /// <summary>
        /// The event enable flag.
        /// </summary>
        private bool _enablePDMEvent = false;
        /// <summary>
        /// The reset offline mode flag.
        /// </summary>
        private bool _resetOffLineMode = false;
        /// <summary>
        /// The solid edge instance.
        /// </summary>
        private readonly SolidEdge.Framework.Interop.Application _seInstance;

        /// <summary>
        /// Initializes a new instance of the <see cref="EnableDisablePDMEvent"/> class.
        /// </summary>
        /// <param name="instance">The solid edge instance.</param>
        public EnableDisablePDMEvent(SolidEdge.Framework.Interop.Application instance)
        {
            _seInstance = instance;
            // This only acts in TeamCenter mode. Otherwise _enablePDMEvent stays false and Dispose
            // does nothing.
            if ((_seInstance != null) && (_seInstance.SolidEdgeTCE != null))
            {
                bool bIsInTCEMode = false;
                _seInstance.SolidEdgeTCE.GetTeamCenterMode(out bIsInTCEMode);
                if (bIsInTCEMode)
                {
                    object offLineModeObj = null;
                    _seInstance.GetGlobalParameter(SolidEdge.Framework.Interop.ApplicationGlobalConstants.seApplicationGlobalOfflineMode, ref offLineModeObj);
                    // A null offline parameter counts as online: nothing is switched and nothing
                    // is restored later.
                    if (offLineModeObj != null)
                    {
                        bool offLineMode = (bool)offLineModeObj;
                        if (offLineMode)
                        {
                            // Offline mode is switched off, and _resetOffLineMode records this so
                            // Dispose turns it back on only when this object changed it.
                            _seInstance.SetGlobalParameter(SolidEdge.Framework.Interop.ApplicationGlobalConstants.seApplicationGlobalOfflineMode, false);
                            _resetOffLineMode = true;
                        }
                    }
                    // Events for the SEECClient add-in stay disabled until Dispose. The flag
                    // records that re-enabling is owed.
                    _seInstance.DisableEventsForGivenAddIn(EnableDisablePDMEvent.SEECClient);
                    _enablePDMEvent = true;
                }
            }
        }

        /// <summary>
        /// Finalizes an instance of the <see cref="EnableDisablePDMEvent"/> class.
        /// </summary>
        ~EnableDisablePDMEvent()
        {
            // Passing false restores nothing; events and offline mode come back only through an
            // explicit Dispose.
            Dispose(false);
        }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            // Use SupressFinalize in case a subclass
            // of this type implements a finalizer.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources.
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        public virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                if ((_seInstance != null) && (_seInstance.SolidEdgeTCE != null))
                {
                    if (_enablePDMEvent)
                    {
                        // Restore order: TeamCenter mode, then add-in events, then offline mode.
                        _seInstance.SolidEdgeTCE.SetTeamCenterMode(true);
                        _seInstance.EnableEventsForGivenAddIn(EnableDisablePDMEvent.SEECClient);
                        if (_resetOffLineMode)
                        {
                            _seInstance.SetGlobalParameter(SolidEdge.Framework.Interop.ApplicationGlobalConstants.seApplicationGlobalOfflineMode, true);
                            // Clearing the flag stops a repeated Dispose from setting offline mode
                            // again.
                            _resetOffLineMode = false;
                        }
                    }
                }
            }
        }
    }
}
