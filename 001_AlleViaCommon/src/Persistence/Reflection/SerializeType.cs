namespace AlleVia.Common.Persistence.Reflection
{
	/// <summary>
	/// Represents the serialization type associated with the serialize object
	/// </summary>
	public enum SerializeType
	{
		/// <summary>
		/// Any enum
		/// </summary>
		Enum,
		/// <summary>
		/// Any list collection
		/// </summary>
		List,
		/// <summary>
		/// Any keyed list collection
		/// </summary>
		KeyedList,
		/// <summary>
		/// Any convetable tpe to and form string
		/// </summary>
		Convertable,
		/// <summary>
		/// Any type of value unclassifed expressed as a custom member
		/// </summary>
		Custom,
		/// <summary>
		/// Any type ov value which expressed acrros fields
		/// </summary>
		Fields,
		/// <summary>
		/// Any type ov value which expressed acrros properties
		/// </summary>
		Public,
		/// <summary>
		/// Any type ov value which provides a Parse method
		/// </summary>
		Parser,
		/// <summary>
		/// Any type ov value which provides a Create method
		/// </summary>
		Factory,
		/// <summary>
		/// Any type ov value which provides both a Parser and a Factory methods
		/// </summary>
		Parsable,
		/// <summary>
		/// A member which is of type ISelfDeserialized
		/// </summary>
		SelfDeserialized,
		/// <summary>
		/// A simple self serialized member
		/// </summary>
		OwnSerialize,
		/// <summary>
		/// A tuple of values
		/// </summary>
		Tuple,
		/// <summary>
		/// A serialized collection additionally a ISet
		/// contract whether explictily supported or tested in reflection process
		/// </summary>
		Set
	}
}
