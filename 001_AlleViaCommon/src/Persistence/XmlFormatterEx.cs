using System;
using System.Collections;
using System.Collections.Specialized;
using System.IO;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml.Serialization;
using System.Xml;
using AlleVia.Common.Persistence.Reflection;
using AlleVia.Common.Persistence.Serialization;

namespace AlleVia.Common.Persistence
{
	/// <summary>
	/// Extended version of XMLFormatter, offers direct control to file format output via specific control interfaces, as well as providing mechanism for deserialized entity's to request missing type definitions (case: subclass as super class).
	/// </summary>
	public class XmlFormatterEx : XmlFormatter
	{

		/// <summary>
		/// Allows for the control over if strings have CDATA tags, else they are entity encoded. 
		/// </summary>
		public static bool StringsAsCDATA { get; set; }


		/// <summary>
		/// Represents special null tag name used to describe assignmnet of null values (outer most object can not be null).
		/// </summary>
		private const string NULL_VALUE_TAG_NAME = "NullValue_";

		/// <summary>
		/// Represents the name of the optional derivation attribute for non-intrinsic serializable instances.
		/// </summary>
		private const string DERIVED_TYPE_ATTRIBUTE_NAME = "derivedType";


		/// <summary>
		/// Create new XMLFormatterEx instance.
		/// </summary>
		public XmlFormatterEx()
		{

		}

		internal static string GenerateTypeXmlSafeName(Type type)
		{
			Func<Type, string> declaringTypePrefix = (processedType) =>
			{
				StringBuilder sb = new StringBuilder();
				while (processedType.IsNested)
				{
					sb.AppendFormat("_in_{0}",processedType.DeclaringType.Name);
					processedType = processedType.DeclaringType;
				}
				return sb.ToString();
			};

			// Nested types get their declaring types appended after the type's own name, e.g.
			// Inner nested in Outer in namespace Ns gives "Ns.Inner_in_Outer".
			String baseName = String.Format("{0}.{1}{2}", type.Namespace, type.Name, declaringTypePrefix(type));
			// The pattern matches every allowed character, so removing its matches leaves only the
			// disallowed ones, such as the backtick in generic names.
			var legalName = Regex.Replace(baseName, "(([A-Z]|_|[a-z]|[0-9]|-|\\.))", String.Empty);
			// Each disallowed character is then stripped from the name. For example, "List`1"
			// becomes "List1".
			foreach (char x in legalName) baseName = baseName.Replace(x.ToString(), String.Empty);

			// Generic arguments are named recursively. For example, List<int> gives
			// "System.Collections.Generic.List1_of_System.Int32".
			if (type.IsGenericType)
			{
				StringBuilder sb = new StringBuilder();
				sb.AppendFormat("{0}_of_", baseName);
				foreach (var genericParameter in type.GetGenericArguments())
					sb.AppendFormat("{0}_and_", GenerateTypeXmlSafeName(genericParameter));
				var full = sb.ToString();
				// Drops the separator that follows the last argument.
				return full.Remove(full.LastIndexOf("_and_"));
			}
			else
				return baseName;
		}

		/// <summary>
		/// Create an object by parsing XML, overloaded to implement special information/interface support. 
		/// </summary>
		/// <param name="parentInfo">Structure of parent class.</param>
		/// <param name="name">Name of object to be recreated.</param>
		/// <param name="keyID">Unique key identifier fetched as attribute if possible, parent object uses for keyed lists.</param>
		/// <returns>Recreation of base64 binary data serialized XML, or null.</returns>
		protected override object GetObject(ClassSerializationInfo parentInfo, out string name, out string keyID)
		{
			keyID = null;
			string actualType = null;
			ClassSerializationInfo info = null;
			MemberSerializationInfo memberInfo = null;

			XmlNodeType nodeType = ReadToData(true);
			name = xr.LocalName;
			// The null tag is checked before any prefix or type lookup, because it has no
			// registered class.
			if (name == NULL_VALUE_TAG_NAME) return null; //Handle special "null" tag name, explictly written for sake of extra support. 

			string prefix = null;
			int indexOfPrefixDelim = name.IndexOf(':');
			if (indexOfPrefixDelim != -1)
			{
				prefix = name.Substring(0,indexOfPrefixDelim);
				name = name.Substring(indexOfPrefixDelim + 1);
			}

			if (nodeType == XmlNodeType.Element)
			{
				// A derivedType attribute takes precedence over any name prefix, so a subclass
				// stored under its base member's tag resolves to the actual type.
				if (xr.MoveToAttribute(DERIVED_TYPE_ATTRIBUTE_NAME))
				{
					prefix = xr.Value;
					xr.MoveToElement();
				}				
			}

			//Determine the type of object being created, note may have been encoded with attribute for subclasssing.
			if (parentInfo != null)
			{
				memberInfo = parentInfo.GetMemberInfo(name, true);
			}

			info = classDefs.GetClassInfo(memberInfo, name, prefix);
			// The lookup runs before this check so that an end element still gets a name, but no
			// object is built from it.
			if (nodeType == XmlNodeType.EndElement) return null;

			//Take care of requesting missing data:
			if (info == null)
			{
				// The parent is asked for the type only when neither the member nor the tag
				// resolved. The exception follows if that also fails.
				if (parentInfo != null) info = classDefs.GetClassInfo(parentInfo.RequestMissingType(name));
				if (info == null)
				{
					string parentClassName = parentInfo != null ? parentInfo.TargetType.ToString() : "<None>";
					throw new Exception(String.Format("No Type or Member was registered for XML tag '{0}', child of tag representing class {1}", xr.LocalName, parentClassName));
				}
			}
			else
				name = memberInfo != null ? name : info.TagName;

			string keyPropName = info.KeyPropertyName;
			if (keyPropName == null || keyPropName == string.Empty)
			{
				keyPropName = defaultListKeyAttrib;
			}

			var mode = info.SerializationModeType;
			switch (xr.NodeType)
			{
				case XmlNodeType.Attribute:
					//Read-in self-closing intrinsic.
					if (mode == SerializeMode.Text)
					{
						string id = xr.Value;
						// Attributes with special ID serialization were written relative to the
						// parent object, so they are restored against the parent instance.
						if (memberInfo != null && memberInfo.SpecialIDSer) id = SpecialIDSerializerManager.RestoreRuntimeID(id, name, parentInfo.Instance);
						return info.CreateObject(id);
					}
					else
					{
						throw new Exception(String.Format("Encountered unparsable XML attribute '{0}' of class {1}, Type {2} is registered, but not for parsing.", name, parentInfo.TargetType, info.TargetType));
					}
				case XmlNodeType.Element:
					if (xr.MoveToAttribute(keyPropName))
					{
						keyID = xr.Value;
						xr.MoveToElement();
					}
					string memberName = null;
					switch (mode)
					{
						case SerializeMode.OwnSerialize:
						{
							object value = info.CreateInstance();
							if (value is IOwnSerialize)
							{
								var drdInstance = value as IOwnSerialize;
								// Moves onto the base64 text content of the element.
								XmlNodeType type = ReadToData(false);
								int read = 0;
								var buffer = new byte[1000];
								using (MemoryStream stream = new MemoryStream())
								{
									// Reads decoded chunks until the content reader returns 0 at
									// the end of the text.
									while ((read = xr.ReadContentAsBase64(buffer, 0, 50)) > 0)
									{
										stream.Write(buffer, 0, read);
									}
									stream.Position = 0;
									drdInstance.BinDeser(stream.ToArray());
								}
								// Leaves the reader on the end tag so the caller continues after
								// this element.
								if (xr.NodeType != XmlNodeType.EndElement) xr.Read();
							}
							return value;
						}

						//Read in text mode, use deserializer to create object using string.
						case SerializeMode.Text:
						{
							string data = null;
							// An empty element or an immediate end tag yields an empty string,
							// never null. Null is only written as the null tag.
							if (xr.IsEmptyElement || ReadToData(false) == XmlNodeType.EndElement)
							{
								data = string.Empty;
							}
							else if (xr.NodeType == XmlNodeType.CDATA)
							{
								data = xr.Value;
							}
							else if (xr.NodeType == XmlNodeType.Text)
							{
								data = xr.Value;
							}
							// Advances past the text node so the enclosing loop next sees this
							// element's end tag.
							xr.Read();
							if (memberInfo != null && memberInfo.SpecialIDSer)
								data = SpecialIDSerializerManager.RestoreRuntimeID(data, name, parentInfo.Instance);

							return info.CreateObject(data);
						}

						//Make instance of a list, iterate through children making spools.
						case SerializeMode.List:
						{
							IList list = (IList)info.CreateInstance();
							if (!xr.IsEmptyElement)
							{
								// Each pass reads one child, then repositions on the next sibling
								// or the list's end tag.
								ReadToData(false);
								while (xr.NodeType != XmlNodeType.EndElement)
								{
									// Only element children are valid list items. Text at this
									// level means the reader lost its position.
									if (xr.NodeType != XmlNodeType.Element) throw new Exception("XmlFormatter out of sync");
									object nextVal = GetObject(info, out memberName, out actualType);
									list.Add(nextVal);
									ReadToData(false);
								}
							}
							return list;
						}
						case SerializeMode.Set:
							{
								dynamic set = (dynamic)info.CreateInstance();
								if (!xr.IsEmptyElement)
								{
									ReadToData(false);
									while (xr.NodeType != XmlNodeType.EndElement)
									{
										object nextVal = GetObject(info, out memberName, out actualType);
										set.Add((dynamic)nextVal);
										ReadToData(false);
									}
								}
								return (dynamic)set;
							}
						//Make instance of a keyed list, anticipate <Key> <Value> instances.
						case SerializeMode.KeyedList:
						{
							IDictionary dict = (IDictionary)info.CreateInstance();
							if (!xr.IsEmptyElement)
							{
								ReadToData(false);
								while (xr.NodeType != XmlNodeType.EndElement)
								{
									// Entries are stored as sibling pairs, key first then value,
									// in the order SaveObject writes them. A repeated key
									// overwrites the earlier value.
									object key = GetObject(info);
									ReadToData(false);
									object value = GetObject(info);
									ReadToData(false);
									dict[key] = value;
								}
							}
							return dict;
						}

						//Make a type that has a set number of items.
						case SerializeMode.Tuple:
						{
							// The tuple factory receives its items wrapped under "orderedList",
							// the same key SaveObject reads from when writing.
							IDictionary deser = new ListDictionary();
							IList ordered = new System.Collections.Generic.List<object>();
							if (!xr.IsEmptyElement)
							{
								while (ReadToData(false) == XmlNodeType.Element)
								{
									object nextVal = GetObject(info, out memberName, out actualType);
									ordered.Add(nextVal);
								}
							}
							deser.Add("orderedList", ordered);
							return info.CreateObject(deser); //Note: this is the creation method of the tuple type itself. 
							
						}

						//This is an object that has attributes contained in a keyed list representing special members in serialization.
						case SerializeMode.MemberTable:
						{
							IDictionary deser = new ListDictionary();
							if (xr.HasAttributes)
							{
								while (xr.MoveToNextAttribute())
								{
									// The list key and derivedType attributes describe the element
									// itself and are not members, so they are skipped.
									if (xr.LocalName != defaultListKeyAttrib && xr.LocalName != DERIVED_TYPE_ATTRIBUTE_NAME)
									{
										object value = GetObject(info, out memberName, out actualType);
										deser[memberName] = value;
									}
								}
								// Returns from the attributes to the element so IsEmptyElement and
								// the child reads refer to it.
								xr.MoveToElement();
							}
							if (!xr.IsEmptyElement)
							{
								while (ReadToData(false) == XmlNodeType.Element)
								{
									object value = GetObject(info, out memberName, out actualType);
									deser[memberName] = value;
								}
							}
							return info.CreateObject(deser); //Note: this is the creation method of the table type itself. 
						}

						//Make a normal object instance, set properties.
						case SerializeMode.Normal:
						{
							object value = info.CreateInstance();
							// BeforeDeserialize runs before any member is set, and
							// AfterDeserialize runs after all attributes and child elements.
							if (value is ICustomSerializable)
							{
								((ICustomSerializable)value).BeforeDeserialize();
							}

							if (xr.HasAttributes)
							{
								while (xr.MoveToNextAttribute())
								{
									if (xr.LocalName != defaultListKeyAttrib && xr.LocalName != DERIVED_TYPE_ATTRIBUTE_NAME)
									{
										object memberValue = GetObject(info, out memberName, out actualType);
										info.SetMemberValue(value, memberName, memberValue);
									}
								}
								xr.MoveToElement();
							}

							if (!xr.IsEmptyElement)
							{
								while (ReadToData(false) == XmlNodeType.Element)
								{
									object memberValue = GetObject(info, out memberName, out actualType);
									info.SetMemberValue(value, memberName, memberValue);
								}
							}

							if (value is ICustomSerializable)
							{
								((ICustomSerializable)value).AfterDeserialize();
							}
							// Runs after AfterDeserialize, so it sees the object's final member
							// values.
							info.FinishSetValues(value);
							return value;
						}


					}
					break;
			}
			return null;
		}

		protected override XmlNodeType ReadToData(bool checkCurrent)
		{
			// With checkCurrent false the reader always advances at least once. With true the
			// current node may be returned as is.
			if (!checkCurrent) xr.Read();
			do
			{
				XmlNodeType nodeType = xr.NodeType;
				// Whitespace, comments and declarations are skipped. Only nodes that carry data or
				// end an element are returned.
				if (nodeType == XmlNodeType.CDATA || nodeType == XmlNodeType.Element || nodeType == XmlNodeType.Text || nodeType == XmlNodeType.EndElement || nodeType == XmlNodeType.Attribute)
					return nodeType;
			} while (xr.Read());
			// Returned only when the input runs out.
			return XmlNodeType.None;
		}

		/// <summary>
		/// Helper method that writes a start element and if this is a subclass, overrides the default type tag to set the XML attribute relfecting the actual type (note this is only to be used non-simple types).
		/// </summary>
		/// <param name="name">The name of the element.</param>
		/// <param name="actualType">The actual physical type of the element.</param>
		protected void WriteStartElement(string name, string actualType = null)
		{
			xw.WriteStartElement(name);
			if (actualType != null) xw.WriteAttributeString(DERIVED_TYPE_ATTRIBUTE_NAME, actualType);
		}


		/// <summary>
		/// Write an object out, branch out based on type, ClassDefinitions class has special support XMLFormatter interface support.
		/// </summary>
		/// <param name="info">Serialization info of parent (if non-null).</param>
		/// <param name="obj">Object to be serialized.</param>
		/// <param name="isAttribOverride">Is this object to be written as XML attribute? </param>
		/// <param name="nameOverride">Tag name of object to be used in place of what is defualted by value. </param>
		protected override void SaveObject(MemberSerializationInfo info, object obj, bool isAttribOverride, string nameOverride, object listKeyValue)
		{
			if (obj == null)
			{
				// A null attribute is simply omitted, and an absent attribute reads back as unset.
				// Elements need the explicit null tag to keep positions in lists and tuples.
				if (info == null || info.XmlAttribute == false)
				{
					xw.WriteStartElement(NULL_VALUE_TAG_NAME);
					xw.WriteEndElement();
				}
				return;
			}

			//Check for exact match on class, if exists, use special methods:
			ClassSerializationInfo cinfo = classDefs.GetClassInfo(obj.GetType());
			if (cinfo == null)
			{
				// Objects whose type is not registered are not written at all.
				return;
			}
			var mode = cinfo.SerializationModeType;

			//Write out tags, special case for non len. 1 strings:
			string nodeName = null;
			string actualType = null;
			if (nameOverride != null)
			{
				if (mode != SerializeMode.Text)
				{
					nodeName = nameOverride;
				}
				else
					nodeName = nameOverride.TrimStart('@');
			}
			else
			{
				// A tag name with a type delimiter holds the actual type before it and the node
				// name after it. The actual type becomes the derivedType attribute.
				var name = cinfo.GetTagName(info, obj).Split(ClassSerializationInfo.typeDelim);
				nodeName = name.Length > 1 ? name[1] : name[0];
				actualType = name.Length > 1 ? name[0] : null;
			}

			object data = cinfo.GetSerializableData(obj);
			if (mode == SerializeMode.OwnSerialize)
			{
				IOwnSerialize sinVal = obj as IOwnSerialize;
				if (sinVal != null)
				{
					WriteStartElement(nodeName, actualType);
					var ret = sinVal.BinSer();
					xw.WriteBase64(ret, 0, ret.Length);
					xw.WriteEndElement();
				}
			}
			else if (mode == SerializeMode.Normal)
			{
				WriteStartElement(nodeName, actualType);
				ICustomSerializable sinVal = obj as ICustomSerializable;
				if (sinVal != null) sinVal.BeforeSerialize();
				// Child attributes that use special ID serialization resolve against this object.
				PreviousLevelObject = obj;
				if (listKeyValue != null)
				{
					// The list key must be written as an attribute right after the start tag,
					// before any child content.
					SaveObject(null, listKeyValue, true, defaultListKeyAttrib, null);
				}

				var members = new ArrayList();
				foreach (MemberSerializationInfo member in cinfo.Members)
				{
					if (sinVal != null && member.ShouldAskForSer && !sinVal.ShouldSerialize(member.Target.Name)) continue;
					ClassSerializationInfo minfo = classDefs.GetClassInfo(member.GetTargetType());
					object val = cinfo.GetMemberValue(obj, member.Name);
					// The XML writer accepts attributes only before child content, so text
					// attributes are written at once and every other member is deferred.
					if (member.XmlAttribute && minfo.SerializationModeType == SerializeMode.Text) //Do not defer this attribute:
					{
						SaveObject(member, val);
					}
					else //Defer writing of this member:
					{
						// Deferred entries are stored as member/value pairs, so i steps by 2.
						members.Add(member);
						members.Add(val);
					}
				}


				for (int i = 0; i < members.Count; i += 2)
				{
					// Null deferred members are skipped and not written with the null tag, so on
					// reading they keep the value the constructor set.
					if (members[i + 1] != null) SaveObject((MemberSerializationInfo)members[i], members[i + 1]);
				}
				xw.WriteEndElement();
				if (sinVal != null) sinVal.AfterSerialize();
			}
			else if (data != null)
			{
				if (mode == SerializeMode.KeyedList || mode == SerializeMode.MemberTable)
				{
					IDictionary iDict = (IDictionary)data;
					WriteStartElement(nodeName, actualType);
					if (mode == SerializeMode.KeyedList)
					{
						foreach (DictionaryEntry kvp in iDict)
						{
							SaveObject(null, kvp.Key);
							SaveObject(null, kvp.Value);
						}
					}
					else
					{
						// The first pass writes '@' keys as attributes, because they must come
						// before the child elements written in the second pass.
						foreach (DictionaryEntry kvp in iDict)
						{
							object val = kvp.Value;
							if (val != null)
							{
								string name = (string)kvp.Key;
								if (name.StartsWith("@")) SaveObject(null, val, true, name.Substring(1));
							}
						}
						foreach (DictionaryEntry kvp in iDict)
						{
							object val = kvp.Value;
							if (val != null)
							{
								string name = (string)kvp.Key;
								if (!name.StartsWith("@")) SaveObject(null, val, false, name);
							}
						}
					}
					xw.WriteEndElement();
				}
				else if (mode == SerializeMode.Text)
				{
					if (isAttribOverride || (info != null && info.XmlAttribute == true))
					{
						string val = (string)data;
						if (info != null && info.SpecialIDSer == true) val = (string)SpecialIDSerializerManager.CreatePersistableID(val, nodeName, PreviousLevelObject);
						xw.WriteAttributeString(nodeName, val);
					}
					else
					{
						WriteStartElement(nodeName, actualType);
						if (listKeyValue != null)
						{
							SaveObject(null, listKeyValue, true, defaultListKeyAttrib, null);
						}
						string val = (string)data;
						if (info != null && info.SpecialIDSer == true) val = (string)SpecialIDSerializerManager.CreatePersistableID(val, nodeName, PreviousLevelObject);
						// CDATA is chosen for the whole run through the static StringsAsCDATA
						// setting. The reader accepts both CDATA and encoded text.
						if (StringsAsCDATA == true) xw.WriteCData(val); else xw.WriteString(val);
						xw.WriteEndElement();
					}
				}
				else if (mode == SerializeMode.Tuple)
				{
					IList orderedList = (IList)((IDictionary)data)["orderedList"];
					WriteStartElement(nodeName, actualType);
					if (listKeyValue != null)
					{
						SaveObject(null, listKeyValue, true, defaultListKeyAttrib, null);
					}
					foreach (object obj2 in orderedList)
					{
						SaveObject(null, obj2);
					}
					xw.WriteEndElement();
				}
				else if (mode == SerializeMode.List)
				{
					WriteStartElement(nodeName, actualType);
					if (listKeyValue != null)
					{
						SaveObject(null, listKeyValue, true, defaultListKeyAttrib, null);
					}
					IList iLst = (IList)data;
					for (int i = 0; i < iLst.Count; i++) SaveObject(null, iLst[i]);
					xw.WriteEndElement();
				}
				else if (mode == SerializeMode.Set)
				{
					WriteStartElement(nodeName, actualType);
					if (listKeyValue != null) SaveObject(null, listKeyValue, true, defaultListKeyAttrib, null);
					dynamic iSet = data;
					foreach (dynamic value in iSet)
					{
						SaveObject(null, value);
					}
					xw.WriteEndElement();
				}
			}
		}


	}
}
