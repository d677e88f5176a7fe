using SolidEdge.Framework.Interop;
using System;

namespace PartCompare.Application
{
    /// <summary>
    /// Turn ON: Display Alerts (Display Alert As Strings).
    /// </summary>
    /// <seealso cref="System.IDisposable" />
    public class CTurnOnDisplayAters : IDisposable
    {
        /// <summary>
        /// The solid edge instance.
        /// </summary>
        private readonly SolidEdge.Framework.Interop.Application _seInstance;
        /// <summary>
        /// The display alerts
        /// </summary>
        private readonly bool _bDisplayAlerts;

        /// <summary>
        /// Initializes a new instance of the <see cref="CTurnOnDisplayAters"/> class.
        /// </summary>
        /// <param name="instance">The solid edge instance.</param>
        public CTurnOnDisplayAters(SolidEdge.Framework.Interop.Application instance)
        {
            _seInstance = instance;
            if (_seInstance != null)
            {
                // The previous setting is captured before alerts are forced on, so Dispose
                // restores the host's prior state rather than turning alerts off.
                _bDisplayAlerts = _seInstance.DisplayAlerts;
                _seInstance.DisplayAlerts = true;
            }
        }

        /// <summary>
        /// Finalizes an instance of the <see cref="CTurnOnDisplayAters"/> class.
        /// </summary>
        ~CTurnOnDisplayAters()
        {
            // Passing false restores nothing, so the alert setting returns only through an
            // explicit Dispose, such as a using block.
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
                if (_seInstance != null)
                {
                    // With a null instance nothing was changed, so nothing is restored.
                    _seInstance.DisplayAlerts = _bDisplayAlerts;
                }
            }
        }
    }
}
