/*
 * Writes and reads object graphs in a compact binary layout, driven by the metadata in
 * ClassSerializationInfoCollection. Each object is written as its tag string followed by a payload
 * that depends on its serialization mode: member objects for Normal, key/value pairs for
 * dictionaries, items for lists, length-prefixed bytes for OwnSerialize, and a raw primitive for
 * Text. Every container writes its child count first. GetObject mirrors SaveObject step by step,
 * so a change to one must be made to the other. The reader and writer are held in fields that each
 * top-level call replaces, so one instance cannot run two operations at the same time.
 */
using System;
using System.IO;

using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using AlleVia.Common.Persistence;
using AlleVia.Common.Persistence.Reflection;
using System.Runtime.Serialization;
namespace AlleVia.Common.Persistence
{
    public class BinFormatter : IFormatter
    {
        /// <summary>
        /// Set by Deserialize; GetObject and Read take all input from it.
        /// </summary>
        protected BinaryReader xr;
        /// <summary>
        /// Set by Serialize; SaveObject and Write send all output to it.
        /// </summary>
        protected BinaryWriter xw;
        protected const string defaultListKeyAttrib = "key_";
        protected bool indent = true;
        protected ClassSerializationInfoCollection classDefs = null; //Dictionary of the types to serialize

        /// <summary>
        /// Creates a new instance of this class.
        /// </summary>
        public BinFormatter()
        {
            // Uses the shared registry, so any assembly registered elsewhere, for example by
            // DynamicLoader, can be written and read here.
            classDefs = ClassSerializationInfoCollection.Instance;
        }
        public object Deserialize(Stream file)
        {
            // The reader is never disposed, so the caller's stream stays open.
            BinaryReader rdr = new BinaryReader(file);
            return Deserialize(rdr);
        }
        /// <summary>
        /// Deserializes a stream in a previously defined format.
        /// </summary>
        /// <param name="reader">Input Stream to deserialize.</param>
        /// <returns></returns>
        public object Deserialize(BinaryReader reader)
        {
            this.xr = reader;
            //get first tag and use it to call recursive function
            string strName;
            // The root has no parent info, so its tag must resolve as a registered class tag.
            return GetObject(null, out strName);
        }


        /// <summary>
        /// Serializes an object graph into a stream.
        /// </summary>
        /// <param name="file">
        /// A <see cref="System.IO.Stream"/>
        /// </param>
        /// <param name="graph">
        /// A <see cref="System.Object"/>
        /// </param>
        public void Serialize(Stream file, Object graph)
        {
            // The writer is flushed but not disposed, so the stream stays open for the caller.
            this.xw = new BinaryWriter(file);
            Serialize(this.xw, graph);
            this.xw.Flush();
        }
        public void Serialize(BinaryWriter writer, Object graph)
        {
            this.xw = writer;
            // The root is saved with no member info, so its tag comes from the class info alone.
            SaveObject(null, graph);
        }

        /// <summary>
        /// Called recursively to save our complex object tree to a binary stream.<br/>
        /// New property stores whether the item is a true class, or just a property of another class.
        /// </summary>
        /// <param name="info">Parent MemberSerializationInfo node.</param>
        /// <param name="obj">Object to be serialized.</param>
        protected void SaveObject(MemberSerializationInfo info, object obj)
        {
            // A null produces no bytes at all, which is why every count written below leaves out
            // null members, entries and items.
            if (obj == null) return; //we dont save null objects

            ClassSerializationInfo cssi = classDefs.GetClassInfo(obj.GetType());
            // An unregistered type writes nothing.
            if (cssi == null)
            {
                return;
            }
            SerializeMode type = cssi.SerializationModeType;
            string tagName = null;
            // The tag may depend on the member being written, which lets GetObject resolve it
            // through the parent's member info.
            tagName = cssi.GetTagName(info, obj);
            object memberval = obj;

            if (type == SerializeMode.Normal)
            {
                xw.Write(tagName);
                //obtain all ICustomSerializable members
                ICustomSerializable cob = obj as ICustomSerializable;
                // This count must match the number of SaveObject calls made below, because
                // GetObject reads exactly that many children.
                int count = 0;

                if (cob != null)
                {
					// BeforeSerialize runs before counting, so any member values it changes are
					// counted correctly.
					cob.BeforeSerialize();
                    foreach (MemberSerializationInfo msi in cssi.Members)
                    {
                        if (cssi.GetMemberValue(obj, msi.Name) != null)
                        {
                            // The same ShouldSerialize test is repeated in the write loop, so it
                            // must give the same answer both times or the count will not match the
                            // children written.
                            if (msi.ShouldAskForSer &&
                                !cob.ShouldSerialize(msi.Target.Name))
                                continue;
                            count++;
                        }
                    }
                }
                else
                {
                    foreach (MemberSerializationInfo msi in cssi.Members)
                        if (cssi.GetMemberValue(obj, msi.Name) != null)
                            count++;
                }
                // Example: three members with one null gives a count of 2, followed by two child
                // objects.
                xw.Write(count);

                foreach (MemberSerializationInfo msi in cssi.Members)
                {
                    object val = cssi.GetMemberValue(obj, msi.Name);
                    if (val== null || 
                        (cob != null && msi.ShouldAskForSer && !cob.ShouldSerialize(msi.Target.Name))) continue; //ignore non existing members
                    SaveObject(msi, val);
                }

                //call After serialize function if available
                if (cob != null)
                    cob.AfterSerialize();

            }
            else //type is not Normal
            {
                if (memberval != null)
                {
                    // Entries with a null value are dropped. Keys and values are written as
                    // complete tagged objects with no member info, so both must be registered
                    // types.
                    if (type == SerializeMode.KeyedList || type == SerializeMode.MemberTable)
                    {
                        IDictionary d = (IDictionary)memberval;
                        xw.Write(tagName);
                        int dictCount = 0;
                        foreach (DictionaryEntry dentry in d)
                            if (dentry.Value != null) dictCount++;
                        xw.Write(dictCount);
                        foreach (DictionaryEntry dentry in d)
                        {
                            if (dentry.Value == null) continue;
                            SaveObject(null, dentry.Key);
                            SaveObject(null, dentry.Value);
                        }
                    }
                    else if (type == SerializeMode.OwnSerialize)
                    {
                        // An object that does not implement IOwnSerialize writes nothing, not even
                        // its tag. The length prefix lets the reader take exactly the bytes of the
                        // payload.
                        IOwnSerialize ioser = obj as IOwnSerialize;
                        if (ioser != null)
                        {
                            xw.Write(tagName);
                            byte[] data=ioser.BinSer();
                            xw.Write(data.Length);
                            xw.Write(data);
                        }
                    }
                    else if (type == SerializeMode.Text)
                    {
                        xw.Write(tagName);
                        // The value is written with no length or type marker, so the reader has to
                        // recover the type from the tag.
                        Write(memberval.GetType(), memberval);
                    }
                    else if (type == SerializeMode.List)
                    {
                        // Null items are skipped, so [a, null, b] is written with a count of 2 and
                        // reads back as [a, b], which shifts the later indexes.
                        xw.Write(tagName);
                        IList l = (IList)memberval;
                        int listCount = 0;
                        for (int i = 0; i < l.Count; i++)
                            if (l[i] != null) listCount++;
                        xw.Write(listCount);
                        for (int i = 0; i < l.Count; i++)
                        {
                            if (l[i]!=null)
                            {
                                SaveObject(null, l[i]);
                            }
                        }
                    }
                }
            }

        }

        /// <summary>
        /// Enums are written as their underlying type. A null string is written as an empty one. A
        /// type not in this list writes nothing, which Read mirrors by consuming nothing and
        /// returning null.
        /// </summary>
        private void Write(Type t, object val)
        {
            if (t.IsEnum)
                Write(Enum.GetUnderlyingType(t), val);
            else if (t == typeof(int))
                xw.Write((int)val);
            else if (t == typeof(long))
                xw.Write((long)val);
            else if (t == typeof(double))
                xw.Write((double)val);
            else if (t == typeof(float))
                xw.Write((float)val);
            else if (t == typeof(decimal))
                xw.Write((decimal)val);
            else if (t == typeof(short))
                xw.Write((short)val);
            else if (t == typeof(ushort))
                xw.Write((ushort)val);
            else if (t == typeof(uint))
                xw.Write((uint)val);
            else if (t == typeof(ulong))
                xw.Write((ulong)val);
            else if (t == typeof(byte))
                xw.Write((byte)val);
            else if (t == typeof(sbyte))
                xw.Write((sbyte)val);
            else if (t == typeof(bool))
                xw.Write((bool)val);
            else if (t == typeof(string))
                xw.Write( val==null?"":(string)val);
            else if (t == typeof(char))
                xw.Write((char)val);
            else if (t == typeof(DateTime))
                xw.Write(((DateTime)val).ToUniversalTime().Ticks - DateTime.FromFileTimeUtc(0).Ticks); // file time, negative before 1601
        }

        /// <summary>
        /// Called recursively to get our object tree from a binary stream.
        /// </summary>
        /// <param name="parentInfo">Parent definition of a certain member or class.</param>
        /// <param name="name">Name of the tag.</param>
        /// <before>Cannot read objects that have circular references, such as parent / child relationships
        /// where both the parent and the child need a reference to each other.</before>
        /// <returns>Returns deserialized object.</returns>
        protected object GetObject(ClassSerializationInfo parentInfo, out string name)
        {
            ClassSerializationInfo cssi = null;
            MemberSerializationInfo member = null;
            // A tag such as "ns:item" is split at its first colon into the namespace "ns" and the
            // name "item".
            name = xr.ReadString();

            string ns = null;
            int sep = name.IndexOf(':');
            if (sep != -1)
            {
                ns = name.Substring(0, sep);
                name = name.Substring(sep + 1);
            }
            if (parentInfo != null)
            {
                // A child of a Normal object is looked up first among the parent's members, so a
                // member can have its own tag and type.
                member = parentInfo.GetMemberInfo(name, true);
            }
            //if it's not defined as a member then maybe it's defined as a normal object info
            cssi = classDefs.GetClassInfo(member, name, ns);
            if (cssi == null)
            {
                if (parentInfo!=null)
                    cssi = classDefs.GetClassInfo(parentInfo.RequestMissingType(name));
                if (cssi == null)
                {
                    string parentInfoString = parentInfo != null ? 
                            parentInfo.TargetType.ToString() : "<None>";

                    throw new Exception(string.Format("No Type or Member was registered for XML tag '{0}', child of tag representing class {1}", name, parentInfoString));
                }
            }
            else
                name = member!= null?name:cssi.TagName;

            SerializeMode fieldDef = cssi.SerializationModeType;
            string strUnused = null;
	        switch (fieldDef)
            {
                case SerializeMode.OwnSerialize:
                    // The instance is created before reading; if it is not IOwnSerialize, no bytes
                    // are consumed, which matches a writer that wrote nothing.
                    object obser=cssi.CreateInstance();
                    {
                        IOwnSerialize iser = obser as IOwnSerialize;
                        if (iser != null)
                        {
                            int count = xr.ReadInt32();
                            byte[] data = xr.ReadBytes(count);
                            iser.BinDeser(data);
                        }
                    }
                    return obser;
                case SerializeMode.Text:
                    // The value's type comes from the member definition when there is one, and
                    // otherwise from the class that matched the tag.
                    if (member == null)
                        return Read(cssi.TargetType);
                    return Read(member.GetTargetType(name));
                case SerializeMode.List:
                    //Get our list object to add our objects to
                    int cnt=xr.ReadInt32();
                    // Each item is read with the list's class info as its parent.
                    IList list = (IList)cssi.CreateInstance();
                    for (int i = 0; i < cnt; i++)
                    {
                    object item = GetObject(cssi, out strUnused);
                        list.Add(item);
                    }
                    return list;
                case SerializeMode.KeyedList:
                case SerializeMode.MemberTable:
                    IDictionary dict = (IDictionary)cssi.CreateInstance();
                    cnt = xr.ReadInt32();
                    for (int i = 0; i < cnt; i++)
                    {
                        // Keys and values are read with no parent, matching how SaveObject writes
                        // them. A repeated key overwrites the earlier value.
                        object key = GetObject(null, out strUnused);
                        object val = GetObject(null, out strUnused);
                        dict[key] = val;
                    }
                    return dict;
                case SerializeMode.Normal:
                    //we have a complex object; construct it by calling our recursive method again
                    object obj = cssi.CreateInstance();

                    // BeforeDeserialize runs before any member is set, and AfterDeserialize runs
                    // after all of them.
                    if (obj is ICustomSerializable)
                        ((ICustomSerializable)obj).BeforeDeserialize();

                    cnt = xr.ReadInt32();
                    //now do members
                    for (int i = 0; i < cnt; i++)
                    {
                        string strName;
                        // Each member carries its own tag, so members can arrive in any order and
                        // are set by the name that GetObject returns.
                        object val=GetObject(cssi, out strName);
                        cssi.SetMemberValue(obj, strName, val);
                    }

                    if (obj is ICustomSerializable)
                        ((ICustomSerializable)obj).AfterDeserialize();

                    return obj;
                default:
                    // An unrecognized mode returns null without reading any payload.
                    return null;
            }
        }

        private object Read(Type t)
        {
            // The type tests and reader calls must stay in step with Write. DateTime values are
            // read as UTC and returned in local time.
            if (t.IsEnum)
                return Enum.ToObject(t, Read(Enum.GetUnderlyingType(t)));
            else if (t == typeof(int))
                return xr.ReadInt32();
            else if (t == typeof(long))
                return xr.ReadInt64();
            else if (t == typeof(double))
                return xr.ReadDouble();
            else if (t == typeof(float))
                return xr.ReadSingle();
            else if (t == typeof(decimal))
                return xr.ReadDecimal();
            else if (t == typeof(short))
                return xr.ReadInt16();
            else if (t == typeof(ushort))
                return xr.ReadUInt16();
            else if (t == typeof(uint))
                return xr.ReadUInt32();
            else if (t == typeof(ulong))
                return xr.ReadUInt64();
            else if (t == typeof(byte))
                return xr.ReadByte();
            else if (t == typeof(sbyte))
                return xr.ReadSByte();
            else if (t == typeof(bool))
                return xr.ReadBoolean();
            else if (t == typeof(string))
                return xr.ReadString();
            else if (t == typeof(char))
                return xr.ReadChar();
            else if (t == typeof(DateTime))
                return new DateTime(xr.ReadInt64() + DateTime.FromFileTimeUtc(0).Ticks, DateTimeKind.Utc).ToLocalTime();
            else
                return null;
        }
        public SerializationBinder Binder
        {
            get
            {
                return null;
            }
            set
            {
            }
        }

        public StreamingContext Context
        {
            get
            {
                return new StreamingContext();
            }
            set
            {
            }
        }
        public ISurrogateSelector SurrogateSelector
        {
            get
            {
                return null;
            }
            set
            {
            }
        }
    }
    /// <summary>
    /// Writes text blocks, each ending with a delimiter character, through a StreamWriter that
    /// wraps the given stream.
    /// </summary>
    public class BlockWriter
    {
        protected char delim;
        protected StreamWriter writer;

        public BlockWriter(Stream file, char delim)
        {
            writer = new StreamWriter(file);
            this.delim = delim;
        }

        public void WriteVersionedBlock(int version, string text)
        {
            // The version is written as a single character. For example, version 3 with delimiter
            // '|' and text "abc" produces the character U+0003, then "|abc|".
            writer.Write((char)version);
            writer.Write(delim);
            writer.Write(text);
            writer.Write(delim);
        }

        public void WriteBlock(string text)
        {
            writer.Write(text);
            writer.Write(delim);
        }
    }
}
