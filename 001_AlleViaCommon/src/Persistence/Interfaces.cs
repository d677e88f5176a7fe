using System;
using System.Collections;
using System.ComponentModel;
using System.Configuration;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Linq;

namespace AlleVia.Common.Persistence
{
	/// <summary>
	/// Represents an object which responds with self serializable members when
	/// <see cref="IPersistableFactory.Serialize"/> is called
	/// </summary>
	public interface ISelfDeserialized
	{
		/// <summary>
		/// Gets all members which can be serialized.
		/// </summary>
		/// <returns>Collection of objects which can be serialized</returns>
		IDictionary GetSerializedMembers();
	}

	/// <summary>
	/// Defines interface for all <see cref="object"/>
	/// which manage the settings files.
	/// </summary>
	/// <remarks>All <see cref="ConfigurationSettings"/>
	/// derived classes must implement this interface.</remarks>
	public interface ISettingsManager : INotifyPropertyChanged
	{
		/// <summary>
		/// Gets the name of the <i>Company</i>.
		/// </summary>
		/// <value>The name of the <i>Company</i>.</value>
		string CompanyName { get; }


		/// <summary>
		/// Gets the name of the <i>Product</i>.
		/// </summary>
		/// <value>The name of the <i>Product</i>.</value>
		string ProductName { get; }


		/// <summary>
		/// Gets the executing file.
		/// </summary>
		/// <value>The executing file.</value>
		string ExecutingFileName { get; }


		/// <summary>
		/// Gets the name of the setting file.
		/// </summary>
		/// <value>The name of the setting file.</value>
		string SettingFilePath { get; }


		/// <summary>
		/// Gets or sets the value of the <see cref="ISettingsManager"/> for the
		/// specified <paramref name="PropertyName"/>
		/// </summary>
		/// <param name="PropertyName">The name of the property</param>
		/// <value>Value, in <see cref="System.String"/> format,
		/// of the specified <paramref name="PropertyName"/>.</value>
		string this[string PropertyName] { get; set; }


		/// <summary>
		/// Reloads the setting.
		/// </summary>
		void Reload();


		/// <summary>
		/// Saves the setting.
		/// </summary>
		void Save();
	}

	/// <summary>
	/// Represents a factory which exposes several create methods
	/// to allow to create either Roaming, Local or Program Data <see cref="ISettingsManager"/> objects
	/// corresponding to the options passed at creation
	/// </summary>
	public interface ISettingsManagerFactory
	{
		/// <summary>
		/// Creates a the setting manager which must be used to manage the <b>Roaming setting</b>
		/// with corresponding to the specified options <paramref name="options"/> is passed.
		/// </summary>
		/// <param name="options">Options with which we configure the setting</param>
		/// <returns>An object implementing <see cref="ISettingsManager"/> corresponding
		/// to created <b>Roaming setting</b>
		/// counterpart</returns>
		ISettingsManager CreateRoaming(SettingsManagerOptions options);


		/// <summary>
		/// Create the setting manager which must be used to manage the <b>Local
		/// setting</b> with corresponding to the specified options <paramref name="options"/>
		/// is passed.
		/// </summary>
		/// <param name="options">Options with which we configure the setting</param>
		/// <returns>An object implementing <see cref="ISettingsManager"/> corresponding
		/// to created <b>Local setting</b>
		/// </returns>
		ISettingsManager CreateLocal(SettingsManagerOptions options);


		/// <summary>
		/// Create the setting manager which must be used to manage the <b>Program Data
		/// setting</b> with corresponding to the specified options <paramref name="options"/>
		/// is passed.
		/// </summary>
		/// <param name="options">Options with which we configure the setting</param>
		/// <returns>An object implementing <see cref="ISettingsManager"/> corresponding
		/// to created <b>Program Data setting</b>
		/// </returns>
		ISettingsManager CreateProgramData(SettingsManagerOptions options);
	}

	/// <summary>
	/// All <see cref="ISettingsSerializer"/> to be to be usable with the settings manager
	/// must implement this interface.
	/// </summary>
	/// <remarks>It is implementer responsibilty to decide how to serialize and deserialize
	/// the settings.</remarks>
	public interface ISettingsSerializer
	{
		/// <summary>
		/// Serializes the specified <paramref name="propertyValue"/>
		/// </summary>
		/// <param name="propertyValue">The value of the property to serialize</param>
		/// <returns>Serialized <paramref name="propertyValue"/>
		/// </returns>
		/// <remarks>All the application property setting are serialized in a node 
		/// suffixed with Setting (e.g MainForm.Bounds.Setting)
		/// Each property is serialized in a node name corresponding to its property name.
		/// (e.g. To serialize the property MainForm.Bounds, the name
		/// of the node should be <i>Bounds</i>)</remarks>
		XmlNode Serialize(object propertyValue);


		/// <summary>
		/// Deserializes the specified <paramref name="xmlNode"/> with
		/// the specified <b>Type</b>
		/// </summary>
		/// <param name="xmlNode">The XML node.</param>
		/// <param name="objectToChange">Object instance, which properties must
		/// change with the deserialized value</param>
		void Deserialize(XmlNode xmlNode, object objectToChange);
	}


	/// <summary>
	/// Represents an object which serialize an id to a special format
	/// </summary>
	public interface ISpecialIDSerializer
	{
		/// <summary>
		/// Represents a method which creates a persistable string
		/// possibly different from <i>Runtime</i> id of the object
		/// </summary>
		/// <param name="originValue"><i>Runtime</i> value</param>
		/// <param name="propertyName">property name</param>
		/// <param name="container">object containig both the id and the subject</param>
		/// <returns>new persistable id</returns>
		string CreatePersistableID(string originValue, string propertyName, object container);


		/// <summary>
		/// Restore the runtime id based on the persistable id {possibly different from the runtime id}
		/// </summary>
		/// <param name="value">origin <i>Runtime</i> value</param>
		/// <param name="propertyName">property name</param>
		/// <param name="container">object containig both the id and the subject</param>
		/// <returns>new <c>runtime</c> id</returns>
		string RestoreRuntimeID(string value, string propertyName, object container);
	}


	/// <summary>
	/// Represent an <see cref="object"/> which allow as a pre-deserialized handler
	/// to deal with serialized members
	/// </summary>
	public interface IVersionDeserializer
	{
		/// <summary>
		/// Handle a pre-deserialized event.
		/// </summary>
		/// <param name="name">Name of the serialized member</param>
		/// <param name="value">Actual value of the serialized member</param>
		void HandleDeserVersion(string name, object value);


		/// <summary>
		/// Gets a <see cref="Type"/> corresponding for member not currently serialized
		/// </summary>
		/// <param name="name">Name of the serialized member</param>
		/// <returns>Actual <see cref="Type"/> of the sa,e named member on the
		/// target object</returns>
		Type GetTypeForMissingField(string name);


		/// <summary>
		/// Handle non serialized members by the actual serialization sequence
		/// </summary>
		/// <param name="name">Name of the serialized member</param>
		/// <param name="value">Actual value of the serialized member</param>
		void HandleMissingField(string name, object value);
	}


	/// <summary>
	/// Represents any <see cref="T:object"/> whichi is capable
	/// of storing itself in raw <see cref="XElement"/> XML and restore itself
	/// from a raw <see cref="XElement"/> XML
	/// </summary>
	public interface IXStorable
	{
		/// <summary>
		/// Resotre itself from a raw <see cref="XElement"/> XML
		/// </summary>
		/// <param name="sourceElement">String repesenting
		/// source <b>XML</b> element</param>
		void XRestore(XElement sourceElement);


		/// <summary>
		/// Store itself to raw <see cref="XElement"/> XML
		/// </summary>
		/// <returns><b>XML</b> string representation
		/// of the current active settings serialization</returns>
		XElement XStore();
	}
}
