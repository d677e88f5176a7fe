using System;

namespace AlleVia.Common.Persistence
{

	/// <summary>
	/// Represents the settings manager type.
	/// </summary>
	/// <remarks>Allow to specify the desired settings
	/// to be created
	/// </remarks>
	[Flags]
	public enum SettingsManagerType
	{

		/// <summary>
		/// Application settings manager type.
		/// </summary>
		Application = 0x01,

		/// <summary>
		/// Global settings manager type,
		/// </summary>
		Global = 0x02,
	}
}
