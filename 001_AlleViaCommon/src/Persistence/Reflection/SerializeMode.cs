using System;

namespace AlleVia.Common.Persistence.Reflection
{
	/// <summary>
	/// Represents the serializatoin mode
	/// </summary>
	public enum SerializeMode
	{
		/// <summary>
		/// List of serialized key vlue pair elements
		/// </summary>
		KeyedList,
		/// <summary>
		/// List of serialized elements
		/// </summary>
		List,
		/// <summary>
		/// Table serialized members each memeber has a diffrefent name
		/// </summary>
		MemberTable,
		/// <summary>
		/// Simple string
		/// </summary>
		Text,
		/// <summary>
		/// Normal or implicit serialization
		/// </summary>
		Normal,
		/// <summary>
		/// Seif serilaized object
		/// </summary>
		OwnSerialize,
		/// <summary>
		/// A tuple of valeues
		/// </summary>
		Tuple,
		/// <summary>
		/// A serialize collection additionally a ISet contract
		/// </summary>
		Set
	}
}
