using System;

namespace AlleVia.Common.Base
{
    /// <summary>
    /// Carries one payload that is fixed when the instance is built. The private setter stops
    /// handlers from replacing it, but they can still change a mutable object it refers to.
    /// </summary>
    public class EventArgs<T> : EventArgs
    {
        /// <summary>
        /// The object associated with the event.
        /// </summary>
        public T Object { get; private set; }

        /// <summary>
        /// Initializes a new instance of this class.
        /// </summary>
        /// <param name="o">The object.</param>
        public EventArgs(T o)
        {
            // Stored as given, with no null check, so handlers must accept null or default(T).
            this.Object = o;
        }
    }

    /// <summary>
    /// Base class for event arguments that can be canceled.
    /// </summary>
    public class CancelEventArgs : EventArgs
    {
        /// <summary>
        /// Set to true to cancel the event.
        /// </summary>
        public bool Cancel { get; set; }

        /// <summary>
        /// Initializes a new instance of this class.
        /// </summary>
        public CancelEventArgs() { }
    }

    /// <summary>
    /// Event arguments that may be generically cancelled.
    /// </summary>
    /// <typeparam name="T">The type associated with the event.</typeparam>
    public class CancelEventArgs<T> : EventArgs<T>
    {
        /// <summary>
        /// Cancel flag.
        /// </summary>
        public bool Cancel { get; set; }

        /// <summary>
        /// Initializes a new instance of this class.
        /// </summary>
        /// <param name="o">The object.</param>
        public CancelEventArgs(T o)
            : base(o)
        {
        }
    }

	/// <summary>
	/// Event arguments that may be generically cancelled and/or may set an event handled.
	/// </summary>
	/// <typeparam name="T">The type associated with the event.</typeparam>
	public class HandledEventArgs<T> : EventArgs<T>
	{
		/// <summary>
		/// Gets or sets whether the event has been handled.
		/// </summary>
		public bool Handled { get; set; }

		/// <summary>
		/// Gets or sets a flag indicating whether to cancel the event.
		/// </summary>
		public bool Cancel { get; set; }

		/// <summary>
		/// Initializes a new instance of this class.
		/// </summary>
		/// <param name="o">The object.</param>
		public HandledEventArgs(T o) :
			base(o) { }
	}
}
