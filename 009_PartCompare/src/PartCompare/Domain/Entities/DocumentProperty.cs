using System;

namespace PartCompare.Domain.Entities
{
	/// <summary>
	/// Represents Document Comparison Property.
	/// </summary>
	/// <seealso cref="System.Object" />
	public class DocumentProperty
	{
		/// <summary>
		/// Gets the name of the document.
		/// </summary>
		public string DocumentName { get; }

		/// <summary>
		/// Gets the group.
		/// </summary>
		public string Group { get; }

		/// <summary>
		/// Gets the name.
		/// </summary>
		public string Name { get; }

		/// <summary>
		/// Gets the value.
		/// </summary>
		public string Value { get; }

		/// <summary>
		/// Gets a value indicating whether this instance is valid.
		/// </summary>
		public bool IsValid { get; }

		/// <summary>
		/// Gets a value indicating whether this <see cref="DocumentProperty"/> is empty.
		/// </summary>
		/// <c>true</c> if empty; otherwise, <c>false</c>.
		public bool IsEmpty => string.IsNullOrWhiteSpace(Value);

		/// <summary>
		/// Initializes a new instance of the <see cref="DocumentProperty" /> class.
		/// </summary>
		/// <param name="documentName">Name of the document.</param>
		/// <param name="propertyGroup">Property group.</param>
		/// <param name="propertyName">Name of the property.</param>
		/// <param name="value">The property value.</param>
		public DocumentProperty(string documentName, string propertyGroup, string propertyName, object value)
		{
			DocumentName = documentName;
			// A null property name becomes an empty string here, so Name is never null.
			Name = GetPropertyName(propertyGroup, propertyName) ?? string.Empty;
			Group = GetGroupName(propertyGroup);
			// A null value is stored as AppConstants.NA, so Value is never null and IsEmpty is
			// false for a missing value.
			Value = value?.ToString() ?? AppConstants.NA;
			// Because Value is never null, this is false only when the name is empty and
			// value.ToString() returned an empty string.
			IsValid = !string.IsNullOrEmpty(Name) || !string.IsNullOrEmpty(Value);
		}

		/// <summary>
		/// Gets the name of the property.
		/// </summary>
		/// <param name="propertyGroup">The property group.</param>
		/// <param name="propertyName">Name of the property.</param>
		/// <returns></returns>
		private string GetPropertyName(string propertyGroup, string propertyName)
		{
			// to provide initial localization for the well-intended & earlier exposed groups.
			try
			{
				// Any exception during lookup is logged and falls back to the raw name, so
				// localization never stops construction.
				if (AppConstants.LocalizedPropertyNames.ContainsKey(propertyGroup))
				{
					var propertyNames = AppConstants.LocalizedPropertyNames[propertyGroup];

					if (propertyNames.ContainsKey(propertyName))
					{
						return propertyNames[propertyName];
					}
				}
			}
			catch (Exception)
			{
				Logger.Info("The Property Name localization unavailable.");
			}

			// Names with no localized entry pass through unchanged.
			return propertyName;
		}

		/// <summary>
		/// Gets the name of the group.
		/// </summary>
		/// <param name="propertyGroup">The property group.</param>
		/// <returns></returns>
		private string GetGroupName(string propertyGroup)
		{
			// to provide initial localization for the well-intended & earlier exposed groups.
			try
			{
				if (AppConstants.LocalizedGroupNames.ContainsKey(propertyGroup))
				{
					return AppConstants.LocalizedGroupNames[propertyGroup];
				}
			}
			catch (Exception)
			{
				Logger.Info("The Group Name localization unavailable.");
			}
			// Groups with no localized entry, or a failed lookup, keep the raw group name.
			return propertyGroup;
		}
	}
}
