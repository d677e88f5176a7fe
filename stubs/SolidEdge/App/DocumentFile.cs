// Stands in for the CAD system's document files (.par, .psm, .asm, .dft): an OLE compound file that holds the
// stand-in's own content in one stream (XML of DocumentData) next to whatever other programs keep in it (the part
// data streams of AlleVia.Common.Streams live in the storage "AddInsStorage"). Saving replaces only that stream.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using OpenMcdf;

namespace SolidEdge.StandIn
{
    public class DocumentData
    {
        public string Kind = "Part";
        public int GeometricVersion;
        public int ModelingMode = 1;
        public string ActiveMember = "";
        public string ActiveSheet = "";
        public List<PropertySetData> PropertySets = new List<PropertySetData>();
        public List<NamedValue> Variables = new List<NamedValue>();
        public List<NamedMatrix> CoordinateSystems = new List<NamedMatrix>();
        public List<BodyData> Models = new List<BodyData>();
        public List<BodyData> Constructions = new List<BodyData>();
        public List<string> FamilyMembers = new List<string>();
        public List<OccurrenceData> Occurrences = new List<OccurrenceData>();
        public List<SheetData> Sheets = new List<SheetData>();
        public List<UnitData> Units = new List<UnitData>();
        public List<FaceStyleData> FaceStyles = new List<FaceStyleData>();
    }

    public class PropertySetData
    {
        [XmlAttribute] public string Name;
        public List<PropertyData> Properties = new List<PropertyData>();
    }

    public class PropertyData
    {
        [XmlAttribute] public string Name;
        [XmlAttribute] public string Type = "System.String";
        [XmlText] public string Value = "";

        public object Get()
        {
            var type = System.Type.GetType(Type) ?? typeof(string);
            return type == typeof(string) ? Value : Convert.ChangeType(Value, type, CultureInfo.InvariantCulture);
        }

        public void Set(object value)
        {
            value = value ?? "";
            Type = value.GetType().FullName;
            Value = Convert.ToString(value, CultureInfo.InvariantCulture);
        }
    }

    public class NamedValue
    {
        [XmlAttribute] public string Name;
        [XmlAttribute] public double Value;
    }

    public class NamedMatrix
    {
        [XmlAttribute] public string Name;
        /// <summary>4x4 row by row, a point goes as [x y z 1] * M (translation in the last row).</summary>
        public double[] Matrix = Shape.Identity();
    }

    public class BodyData
    {
        [XmlAttribute] public string Name;
        [XmlAttribute] public bool Visible = true;
        [XmlAttribute] public int StyleID;
        /// <summary>Of the part the body was copied from (not kept in the file).</summary>
        [XmlIgnore] public double Density;
        /// <summary>Axis-aligned boxes in meters: x0 y0 z0 x1 y1 z1.</summary>
        public List<double[]> Boxes = new List<double[]>();
    }

    public class OccurrenceData
    {
        [XmlAttribute] public string Name;
        [XmlAttribute] public string FileName;
        public double[] Matrix = Shape.Identity();
    }

    public class SheetData
    {
        [XmlAttribute] public string Name;
        [XmlAttribute] public int Section;
    }

    public class UnitData
    {
        [XmlAttribute] public int Type;
        [XmlAttribute] public int Units;
    }

    public class FaceStyleData
    {
        [XmlAttribute] public int ID;
        [XmlAttribute] public string Name;
        [XmlAttribute] public float Red;
        [XmlAttribute] public float Green;
        [XmlAttribute] public float Blue;
    }

    public static class DocumentFile
    {
        public const string StreamName = "StandInDocument";
        public const string AddInsStorage = "AddInsStorage";
        private static readonly XmlSerializer Serializer = new XmlSerializer(typeof(DocumentData));

        public static string KindOf(string path)
        {
            switch (Path.GetExtension(path).ToLowerInvariant())
            {
                case ".par": return "Part";
                case ".psm": return "SheetMetal";
                case ".asm": return "Assembly";
                case ".dft": return "Draft";
                default: return null;
            }
        }

        public static DocumentData Load(string path)
        {
            using (var root = RootStorage.Open(path, FileMode.Open, FileAccess.Read, StorageModeFlags.None))
            {
                if (root.TryOpenStream(StreamName, out CfbStream stream))
                {
                    using (stream)
                    {
                        return (DocumentData)Serializer.Deserialize(stream);
                    }
                }
            }
            // A compound file without the stand-in's content: an empty document of its kind.
            return New(KindOf(path) ?? "Part");
        }

        /// <summary>
        /// Properties are written into the XML stream with everything else, not into the compound
        /// file's standard summary property-set streams where Solid Edge keeps them. Tools that
        /// read those streams therefore see none of them.
        /// </summary>
        public static void Save(string path, DocumentData data)
        {
            var buffer = new MemoryStream();
            Serializer.Serialize(buffer, data);
            bool exists = File.Exists(path) && new FileInfo(path).Length > 0;
            using (var root = exists
                ? RootStorage.Open(path, FileMode.Open, FileAccess.ReadWrite, StorageModeFlags.None)
                : RootStorage.Create(path))
            {
                if (root.ContainsEntry(StreamName))
                {
                    root.Delete(StreamName);
                }
                using (var stream = root.CreateStream(StreamName))
                {
                    buffer.Position = 0;
                    buffer.CopyTo(stream);
                }
                if (!root.ContainsEntry(AddInsStorage))
                {
                    root.CreateStorage(AddInsStorage);
                }
            }
        }

        /// <summary>A new document of the kind as the default templates hold it.</summary>
        public static DocumentData New(string kind)
        {
            var data = new DocumentData { Kind = kind };
            data.PropertySets.Add(Set("SummaryInformation", "Title", "Subject", "Author", "Keywords", "Comments"));
            data.PropertySets.Add(Set("DocumentSummaryInformation", "Category", "Company", "Manager"));
            data.PropertySets.Add(Set("ProjectInformation", "Document Number", "Revision", "Project Name"));
            data.PropertySets.Add(Set("MechanicalModeling", "Material"));
            data.PropertySets.Add(Set("ExtendedSummaryInformation", "Status", "CreationLocale"));
            data.PropertySets.Add(Set("Custom"));
            data.PropertySets[0].Properties[2].Set(Environment.UserName);
            data.Units.AddRange(new[]
            {
                new UnitData { Type = 1, Units = 17 }, new UnitData { Type = 2, Units = 0 }, new UnitData { Type = 3, Units = 5 },
                new UnitData { Type = 13, Units = 7 }, new UnitData { Type = 16, Units = 4 }, new UnitData { Type = 56, Units = 9 }
            });
            data.FaceStyles.AddRange(new[]
            {
                new FaceStyleData { ID = 1, Name = "Green", Green = 1 }, new FaceStyleData { ID = 2, Name = "Blue", Blue = 1 },
                new FaceStyleData { ID = 3, Name = "Red", Red = 1 }, new FaceStyleData { ID = 4, Name = "White Glass", Red = 1, Green = 1, Blue = 1 }
            });
            if (kind == "Draft")
            {
                data.Sheets.Add(new SheetData { Name = "Sheet1", Section = 0 });
                data.Sheets.Add(new SheetData { Name = "Background", Section = 1 });
                data.ActiveSheet = "Sheet1";
            }
            else
            {
                data.Variables.Add(new NamedValue { Name = "PhysicalProperties_Density", Value = 7850 });
                data.Variables.Add(new NamedValue { Name = "PhysicalProperties_Accuracy", Value = 0.99 });
                data.CoordinateSystems.Add(new NamedMatrix { Name = "Base" });
            }
            return data;
        }

        private static PropertySetData Set(string name, params string[] properties)
        {
            return new PropertySetData { Name = name, Properties = properties.Select(x => new PropertyData { Name = x }).ToList() };
        }

        public static DocumentData Copy(DocumentData data)
        {
            var buffer = new MemoryStream();
            Serializer.Serialize(buffer, data);
            buffer.Position = 0;
            return (DocumentData)Serializer.Deserialize(buffer);
        }
    }
}
