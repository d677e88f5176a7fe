namespace AlleVia.Common.Persistence.Reflection
{
	/// <summary>
	/// Represents an object which is capable of rebinding
	/// its delegates to another instance
	/// </summary>
	public interface IRebindable
	{
		/// <summary>
		/// Rebinds the delegates to another instance
		/// </summary>
		/// <param name="anotherInstance">The another instance.</param>
		void RebindDelegates(object anotherInstance);
	}
}
