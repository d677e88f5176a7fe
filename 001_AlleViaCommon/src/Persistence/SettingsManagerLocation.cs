namespace AlleVia.Common.Persistence
{
	/// <summary>
	/// Represent the location of the configuration file
	/// </summary>
	public enum SettingsManagerLocation
	{
		/// <summary>
		/// Roaming settings location
		/// </summary>
		Roaming,
		/// <summary>
		/// Local settings location
		/// </summary>
		Local,
		/// <summary>
		///  global Settings location
		/// </summary>
		AllUsers
	}
}
