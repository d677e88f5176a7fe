/*
 * Stores application settings in a per-user XML file, acting as a SettingsProvider that the
 * settings framework calls to load and save values. Loading and saving both reopen the file
 * through LoadOrCreateXMLConfig, which falls back to an empty StoredSettings/userSettings/app-node
 * skeleton when the file is absent, unreadable or lacks the app node. Each setting is a setting
 * element, keyed by its name attribute and holding a value element; that element's content depends
 * on the SerializeAs mode: text for String, raw markup for Xml, an imported node for
 * ProviderSpecific. The file path is built from the root folder, the companyName and productName
 * subfolders and the entry assembly name, so those fields must be set before the first load or
 * save. A type-keyed serializer registry is kept alongside for lookup by type or by type name.
 */
using System;
using System.IO;
using System.Configuration;
using System.Collections.Specialized;
using System.Xml;
using System.Reflection;
using System.Collections.Generic;

namespace AlleVia.Common.Persistence
{
    public class SettingsManagerProvider : SettingsProvider
    {
        private string _rootFolder;
        private const string XMLROOT = "StoredSettings";
        private const string NULLATTRIBUTE = "IsNull";
        private const string USERNODE = "userSettings";
        /// <summary>
        /// Maps a registered type to its serializer. GetSerializer also matches subclasses of a key
        /// by walking base types.
        /// </summary>
        private Dictionary<Type, ISettingsSerializer> _serializers = new Dictionary<Type, ISettingsSerializer>();
        /// <summary>
        /// companyName and productName become subfolders of the root folder; when empty they add no
        /// path segment.
        /// </summary>
        internal string companyName = "";
        internal string productName = "";
        /// <summary>
        /// Caches the name returned by ApplicationName; a non-blank value set here overrides the
        /// entry assembly name.
        /// </summary>
        internal string executingAssemblyFileName = "";
        /// <summary>
        /// Used both as the element name when building the skeleton and in "//" XPath queries, so a
        /// subclass that changes it reads and writes under a different element.
        /// </summary>
        protected string APPNODE = "AlleVia.Settings";

        public SettingsManagerProvider(string rootFolder = null)
        {
            // Without an explicit root, files go under the current user's application data folder.
            _rootFolder = rootFolder ?? Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
        }

        public override void Initialize(string name, NameValueCollection config)
        {
            // The provider is registered under ApplicationName, not under the name the framework
            // passes in.
            base.Initialize(ApplicationName, config);
        }

        public override string Name
        {
            get { return "SettingsManagerProvider"; }
        }

        public void RegisterSerializer(Type objectType, ISettingsSerializer serializer)
        {
            // A second registration for the same type replaces the first.
            _serializers[objectType] = serializer;
        }

        /// <summary>
        /// Loads the values of the properties.
        /// </summary>
        public override SettingsPropertyValueCollection GetPropertyValues(SettingsContext sContext, SettingsPropertyCollection settingsColl)
        {
            SettingsPropertyValueCollection settingCollection = new SettingsPropertyValueCollection();
            SettingsPropertyValue settingValue;
            //Load the XML document
            XmlDocument settingsFile = LoadOrCreateXMLConfig();
            //load individual properties
            foreach (SettingsProperty setProp in settingsColl)
            {
                settingValue = new SettingsPropertyValue(setProp);
                // Marking the value clean keeps freshly loaded settings from counting as changed.
                settingValue.IsDirty = false;
                // The framework deserializes SerializedValue into the property type when the value
                // is first read; GetSetting returns a string, an XmlNode or a default.
                settingValue.SerializedValue = GetSetting(setProp, settingsFile);
                settingCollection.Add(settingValue);
            }
            return settingCollection;
        }

        /// <summary>
        /// Saves all the values to persistence.
        /// </summary>
		public override void SetPropertyValues(SettingsContext sContext, SettingsPropertyValueCollection settingsColl)
		{
			// The document is reloaded from disk on each save, so only the passed properties are
			// updated and other stored settings are kept.
			XmlDocument settingsFile = LoadOrCreateXMLConfig();

			foreach (SettingsPropertyValue item in settingsColl)
			{
				SetSetting(item, settingsFile);
			}

			try
			{
				if (!Directory.Exists(GetAppPath()))
					Directory.CreateDirectory(GetAppPath());
				// If the file could not be parsed or had no app node, the loaded document is a
				// fresh skeleton, and saving here overwrites the old file with it.
				settingsFile.Save(Path.Combine(GetAppPath(), GetSettingsFilename()));
			}
			catch (Exception ex)
			{
                throw ex;
				
			}
		}

        /// <summary>
        /// Gets the application name.
        /// </summary>
        public override string ApplicationName
        {
            get
            {
                // The name is resolved once, on first use, and reused afterwards.
                if (string.IsNullOrWhiteSpace(executingAssemblyFileName))
                    executingAssemblyFileName = Path.GetFileNameWithoutExtension(Assembly.GetEntryAssembly().Location);
                return executingAssemblyFileName;
            }
            // Assignments are ignored, so the application name cannot be changed through this
            // property.
            set
            {
            }
        }

        public virtual string GetSettingsFilename()
        {
            // For an entry assembly named App.exe the file is App.config.
            return ApplicationName + (".config");
        }

        [Obsolete("Should be set only from constructor. Kept from compatibility reasons. May be removed in future versions.")]
        public string RootFolder
        {
            get { return _rootFolder; }
            set { _rootFolder = value; }
        }

        public virtual string GetAppPath()
        {
            // With root "C:\Data", companyName "Co" and productName "Tool" the path is
            // C:\Data\Co\Tool; null or empty names add no segment.
            return Path.Combine(_rootFolder, companyName ?? "", productName ?? "");
        }


        /// <summary>
        /// Loads the XML configuration file from disk.
        /// </summary>
        private XmlDocument LoadOrCreateXMLConfig()
        {
            XmlDocument settingsFile = null;

            if ((File.Exists(Path.Combine(GetAppPath(), GetSettingsFilename()))))
            {
                settingsFile = new XmlDocument();
                try
                {
                    settingsFile.Load(Path.Combine(GetAppPath(), GetSettingsFilename()));
                    //If the app node is missing, create a new file
                    if (settingsFile.SelectSingleNode(string.Format("/{0}/{1}/{2}", XMLROOT, USERNODE, APPNODE)) == null)
                        settingsFile = CreateNewXmlConfigFile(APPNODE);
                }
                catch
                {
                    // Any load failure, such as malformed XML, yields an empty skeleton instead of
                    // an exception.
                    settingsFile = CreateNewXmlConfigFile(APPNODE);
                }
            }
            else
                settingsFile = CreateNewXmlConfigFile(APPNODE);

            return settingsFile;
        }

        /// <summary>
        /// Creates a new XML Config file.
        /// </summary>
        private static XmlDocument CreateNewXmlConfigFile(string appNodeName)
        {
            XmlDocument aNewXmlFile = new XmlDocument();
            //01 - Add the XML declaration section
            XmlDeclaration xmldecl = aNewXmlFile.CreateXmlDeclaration("1.0", "utf-8", null);
            aNewXmlFile.AppendChild(xmldecl);

            //02 - Add the root node
            XmlElement root = aNewXmlFile.CreateElement(XMLROOT);
            aNewXmlFile.AppendChild(root);

            //03 Add the User Node
            XmlElement xUserNode = aNewXmlFile.CreateElement(USERNODE);
            aNewXmlFile.DocumentElement.AppendChild(xUserNode);

            //04 - Add the app node
            XmlElement xAppNode = aNewXmlFile.CreateElement(appNodeName);
            xUserNode.AppendChild(xAppNode);

            return aNewXmlFile;
        }

        /// <summary>
        /// Physically reads the XML from the configuration file and returns the value that is found.
        /// </summary>
		private object GetSetting(SettingsProperty setProp, XmlDocument xmlFile)
		{
			object returnValue;
			try
			{
				//String
				if (setProp.SerializeAs == SettingsSerializeAs.String)
				{
					string value = null;
					// A setting that is absent makes SelectSingleNode return null, so reading
					// FirstChild throws and the catch block supplies the default.
					XmlNode node = xmlFile.SelectSingleNode("//setting[@name='" + setProp.Name + "']").FirstChild;
					// A setting element that exists but has no child yields the default, or null
					// if there is no default.
					if (node == null)
					{
						if (setProp.DefaultValue != null)
							if (setProp.SerializeAs == SettingsSerializeAs.String)
								value = setProp.DefaultValue.ToString();
					}
					else
					{
						value = node.InnerText;
					}
					return value;
				}

				//ProviderSpecific
				if (setProp.SerializeAs == SettingsSerializeAs.ProviderSpecific)
				{
					// Returns the node inside the value element, which SetSetting stored by
					// importing the serialized XmlNode.
					XmlNode node = xmlFile.SelectSingleNode("//setting[@name='" + setProp.Name + "']").FirstChild.FirstChild;
					return node;
				}
				else
				{
					// This branch returns the serialized XML held in the value element; the
					// framework deserializes it into the property type. A missing setting throws
					// and falls back to the default.
					return xmlFile.SelectSingleNode("//setting[@name='" + setProp.Name + "']").FirstChild.InnerXml;
				}
			}
			catch (Exception)
			{
				returnValue = null;
				if (setProp.DefaultValue != null)
				{
					if (setProp.SerializeAs == SettingsSerializeAs.String)
						returnValue = setProp.DefaultValue.ToString();
					else
					{
						// Non-string defaults are used only when their text form is non-blank;
						// otherwise the result stays null.
						if (!string.IsNullOrWhiteSpace(setProp.DefaultValue.ToString()))
							returnValue = setProp.DefaultValue;
					}
				}
			}
			return returnValue;
		}

		/// <summary>
		/// Persists the change to the XML config file.
		/// </summary>
		private void SetSetting(SettingsPropertyValue setProp, XmlDocument xmlFile)
		{
			XmlNode node = null;

			try
			{
				// The name is placed directly inside the XPath string; any exception from the
				// query is handled as "not found", so a new setting element is appended.
				node = xmlFile.SelectSingleNode("//setting[@name='" + setProp.Name + "']");
			}
			catch (Exception)
			{
				node = null;
			}

			if (node != null)
			{
				if (setProp.Property.SerializeAs == SettingsSerializeAs.ProviderSpecific)
				{
					// Clears the value element before the new node is imported, so the old content
					// does not stay next to the new content.
					node.FirstChild.RemoveAll();

					XmlNode serializedNode = setProp.SerializedValue as XmlNode;

					if (serializedNode != null)
					{
						// ImportNode copies the node into this document, because a node owned by
						// another document cannot be appended here.
						node.FirstChild.AppendChild(xmlFile.ImportNode(serializedNode, true));
					}
				}
				else if (setProp.Property.SerializeAs == SettingsSerializeAs.String)
				{
					XmlAttribute nullAttributeNode = xmlFile.CreateAttribute(NULLATTRIBUTE);

					if (setProp.PropertyValue != null)
					{
						nullAttributeNode.Value = "false";
						// This assignment replaces the setting element's children, including the
						// value element, with text. GetSetting reads that text back through
						// FirstChild.
						node.InnerText = setProp.SerializedValue.ToString();
					}
					else
					{
						nullAttributeNode.Value = "true";
						node.InnerText = "";
					}
					// Appending an attribute whose name is already present replaces the existing
					// one, so IsNull does not repeat after several saves.
					node.Attributes.Append(nullAttributeNode);
				}
				else
				{
					// The declaration is removed because markup assigned to InnerXml cannot
					// contain an XML declaration.
					node.FirstChild.InnerXml = setProp.SerializedValue.ToString().Replace(
				   "<?xml version=\"1.0\" encoding=\"utf-16\"?>", "");
				}
			}
			else
			{
				// New settings always go under the app node, which LoadOrCreateXMLConfig ensures
				// is present.
				XmlNode settingsNode = xmlFile.SelectSingleNode("//" + APPNODE);

				XmlElement newSetting = xmlFile.CreateElement("setting");

				newSetting.SetAttribute("name", setProp.Name);
				newSetting.SetAttribute("serializeAs", setProp.Property.SerializeAs.ToString());

				settingsNode.AppendChild(newSetting);

				XmlElement innerValue = xmlFile.CreateElement("value");
				if (setProp.Property.SerializeAs == SettingsSerializeAs.ProviderSpecific)
				{
					XmlNode serializedNode = setProp.SerializedValue as XmlNode;
					if (serializedNode != null)
						innerValue.AppendChild(xmlFile.ImportNode(serializedNode, true));
				}
				else if (setProp.Property.SerializeAs.ToString() == "String")
				{
					if (setProp.PropertyValue == null)
					{
						newSetting.SetAttribute(NULLATTRIBUTE, "true");
					}
					else
					{
						newSetting.SetAttribute(NULLATTRIBUTE, "false");
						innerValue.InnerText = setProp.SerializedValue.ToString();
					}
				}
				else
				{
					innerValue.InnerXml = setProp.SerializedValue.ToString().Replace(
				   "<?xml version=\"1.0\" encoding=\"utf-16\"?>", "");
				}

				newSetting.AppendChild(innerValue);
			}
		}

        /// <summary>
        /// Walks up the base types of the value's runtime type until it reaches a type that has a
        /// registered serializer.
        /// </summary>
        private Type FindSerializerType(object propertyValue)
        {
            Type serializerType = propertyValue.GetType();
            while (!_serializers.ContainsKey(serializerType))
            {
                serializerType = serializerType.BaseType;
            }
            return serializerType;
        }

        /// <summary>
        /// Returns the serializer of the nearest registered type in the class chain: with one
        /// registered for Stream, asking for FileStream walks FileStream to Stream and returns it.
        /// Returns null once the chain passes Object. Interfaces are not checked.
        /// </summary>
        public ISettingsSerializer GetSerializer(Type propertyValueType)
        {
            var currentType = propertyValueType;
            while (currentType != null && !_serializers.ContainsKey(currentType))
            {
                currentType = currentType.BaseType;
            }

            if (currentType == null)
                return null;
            return _serializers[currentType];
        }

        /// <summary>
        /// Matches on Type.ToString(), which gives the full name such as "System.String", and
        /// throws when nothing matches.
        /// </summary>
        private ISettingsSerializer FindSerializer(string typeName)
        {
            foreach (var current in _serializers)
            {
                if (current.Key.ToString() == typeName)
                    return current.Value;
            }
            throw new Exception("No corresponding settings serializer found.");
        }

        /// <summary>
        /// As an iterator, it loads the file only when enumeration starts, and each new enumeration
        /// loads it again.
        /// </summary>
        internal IEnumerable<SettingsPropertyValue> InitializePropertyValues()
        {
            XmlNode xmlNode = LoadOrCreateXMLConfig().SelectSingleNode("//" + APPNODE);
            if (xmlNode == null || !xmlNode.HasChildNodes)
                yield break;

            // Every child of the app node is treated as a setting element with name and
            // serializeAs attributes.
            for (int i = 0; i < xmlNode.ChildNodes.Count; i++)
                yield return InitializePropertyValueFromNode(xmlNode.ChildNodes[i]);
        }

        private SettingsPropertyValue InitializePropertyValueFromNode(XmlNode xmlNode)
        {
            SettingsSerializeAs serializeAs = SettingsSerializeAs.String;
            // Converts the serializeAs text to the enum by comparing member names; text that
            // matches no member leaves the mode as String.
            foreach (object value in Enum.GetValues(typeof(SettingsSerializeAs)))
                if (value.ToString() == xmlNode.Attributes["serializeAs"].Value)
                {
                    serializeAs = (SettingsSerializeAs)value;
                    break;
                }

            // Properties are rebuilt with type string, so typed values come back only in string or
            // XML form.
            SettingsProperty setProp = new SettingsProperty(xmlNode.Attributes["name"].Value, typeof(string), this, false, "", serializeAs, new SettingsAttributeDictionary(), false, false);
            //Load value from XML
            SettingsPropertyValue setPropValue = new SettingsPropertyValue(setProp);
            if (serializeAs == SettingsSerializeAs.String)
            {
                // IsNull="true" marks a stored null. Without it, the first child's text is the
                // value, and a setting with no children stays unset.
                if (xmlNode.Attributes[NULLATTRIBUTE] != null && xmlNode.Attributes[NULLATTRIBUTE].Value == "true")
                    setPropValue.PropertyValue = null;
                else
                    if (xmlNode.FirstChild != null) setPropValue.PropertyValue = xmlNode.FirstChild.InnerText;
            }

            //Xml
            if (serializeAs == SettingsSerializeAs.Xml)
                setPropValue.PropertyValue = xmlNode.FirstChild.InnerXml;

            //Provider Specific
            if (serializeAs == SettingsSerializeAs.ProviderSpecific)
            {
                // For ProviderSpecific, the serialized value is the stored node itself and not a
                // string.
                setPropValue.SerializedValue = xmlNode.FirstChild.FirstChild;
            }

            return setPropValue;
        }
    }

}
