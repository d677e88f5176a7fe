// Stands in for the CAD system's document collections: property sets, variables, units of measure, face styles,
// coordinate systems and family members. All read and write the open document's content (DocumentData).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using SolidEdge.Constant.Interop;
using SolidEdge.Framework.Interop;
using SEPart = SolidEdge.Part.Interop;

namespace SolidEdge.StandIn
{
    internal static class Index
    {
        /// <summary>A 1-based position or a name.</summary>
        public static T Find<T>(IList<T> items, object index, Func<T, string> name)
        {
            if (index is string text)
            {
                var found = items.FirstOrDefault(x => string.Equals(name(x), text, StringComparison.OrdinalIgnoreCase));
                if (found == null)
                {
                    throw new COMException($"'{text}' is not in the collection.", unchecked((int)0x80070057));
                }
                return found;
            }
            int i = Convert.ToInt32(index);
            if (i < 1 || i > items.Count)
            {
                throw new COMException($"Index {i} is out of range.", unchecked((int)0x8002000B));
            }
            return items[i - 1];
        }
    }

    /// <summary>Windows, named views, reference planes, sketches, assembly bodies: only counted here.</summary>
    public class Items : SolidEdge.Framework.Interop.Windows, NamedViews, SEPart.RefPlanes, SEPart.Sketchs, SolidEdge.Assembly.Interop.AssemblyBodies
    {
        private readonly object[] _items;

        public Items(int count)
        {
            _items = new object[count];
        }

        public int Count => _items.Length;
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
        /// <summary>
        /// Item on reference planes and sketches always gives null, for any index and without a
        /// range check. Solid Edge returns the plane or sketch, or fails on a bad index.
        /// </summary>
        SEPart.RefPlane SEPart.RefPlanes.Item(object Index) => null;
        SEPart.Sketch SEPart.Sketchs.Item(object Index) => null;
    }

    public class PropertySets : SolidEdge.Framework.Interop.PropertySets
    {
        private readonly Document _document;
        private readonly List<PropertySet> _sets;

        public PropertySets(Document document)
        {
            _document = document;
            _sets = document.Data.PropertySets.Select(x => new PropertySet(document, x)).ToList();
        }

        public int Count => _sets.Count;
        public object Item(object Index) => StandIn.Index.Find(_sets, Index, x => x.Name);
        public IEnumerator GetEnumerator() => _sets.GetEnumerator();

        /// <summary>Writes the properties into the document's file.</summary>
        public void Save()
        {
            _document.Save();
        }
    }

    public class PropertySet : Properties
    {
        private readonly Document _document;
        private readonly PropertySetData _data;

        public PropertySet(Document document, PropertySetData data)
        {
            _document = document;
            _data = data;
        }

        public string Name => _data.Name;
        public int Count => _data.Properties.Count;
        public object Item(object Index) => new Property(_document, StandIn.Index.Find(_data.Properties, Index, x => x.Name));
        public IEnumerator GetEnumerator() => _data.Properties.Select(x => new Property(_document, x)).ToList().GetEnumerator();

        public SolidEdge.Framework.Interop.Property Add(object Name, object Value)
        {
            string name = Convert.ToString(Name);
            if (_data.Properties.Any(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase)))
            {
                throw new COMException($"The property '{name}' already exists.");
            }
            var data = new PropertyData { Name = name };
            data.Set(Value);
            _data.Properties.Add(data);
            _document.Changed();
            return new Property(_document, data);
        }
    }

    public class Property : SolidEdge.Framework.Interop.Property
    {
        private readonly Document _document;
        private readonly PropertyData _data;

        public Property(Document document, PropertyData data)
        {
            _document = document;
            _data = data;
        }

        public string Name => _data.Name;

        public object Value
        {
            get => _data.Get();
            set { _data.Set(value); _document.Changed(); }
        }
    }

    public class VariableList : SolidEdge.Framework.Interop.Variables
    {
        private readonly Document _document;

        public VariableList(Document document)
        {
            _document = document;
        }

        public int Count => _document.Data.Variables.Count;
        public object Item(object Index) => new Variable(_document, StandIn.Index.Find(_document.Data.Variables, Index, x => x.Name));
        public IEnumerator GetEnumerator() => _document.Data.Variables.Select(x => new Variable(_document, x)).ToList().GetEnumerator();
    }

    public class Variable : variable
    {
        private readonly Document _document;
        private readonly NamedValue _data;

        public Variable(Document document, NamedValue data)
        {
            _document = document;
            _data = data;
        }

        public string Name => _data.Name;

        public double Value
        {
            get => _data.Value;
            set { _data.Value = value; _document.Changed(true); }
        }
    }

    /// <summary>Readout units per unit type; values in the database units (meter, kilogram, radian) are formatted in them.</summary>
    public class UnitList : SolidEdge.Framework.Interop.UnitsOfMeasure
    {
        private static readonly Dictionary<UnitTypeConstants, Func<int, Tuple<double, string>>> Readouts = new Dictionary<UnitTypeConstants, Func<int, Tuple<double, string>>>
        {
            { UnitTypeConstants.igUnitDistance, u => Unit(u, new[] { 39.3700787, 3.2808399, 39.3700787, 3.2808399, 3.2808399, 3.2808399, 1.0936133, 0.000621371, 393.700787, 3937.00787, 39370.0787, 0.198838782, 0.198838782, 0.0497096954, 0.00497096954, 1, 100, 1000, 0.001, 1e9 },
                new[] { "in", "ft", "\"", "'", "ft-in", "'-\"", "yd", "mi", "tenth", "hundredth", "thou", "rod", "pole", "ch", "fur", "m", "cm", "mm", "km", "nm" }) },
            { UnitTypeConstants.igUnitAngle, u => Unit(u, new[] { 180 / Math.PI, 1, 200 / Math.PI }, new[] { "deg", "rad", "grad" }) },
            { UnitTypeConstants.igUnitMass, u => Unit(u, new[] { 0.0685217659, 0.00571014716, 2.20462262, 0.00110231131, 0.00110231131, 1, 1000, 0.001, 0.001 }, new[] { "slug", "slinch", "lbm", "ton", "net ton", "kg", "g", "Mg", "t" }) },
            { UnitTypeConstants.igUnitArea, u => Unit(u, new[] { 1550.0031, 10.7639104, 1.19599005, 3.86102159e-7, 0.000247105381, 1, 10000, 1e6, 1e-6 }, new[] { "in^2", "ft^2", "yd^2", "mi^2", "acre", "m^2", "cm^2", "mm^2", "km^2" }) },
            { UnitTypeConstants.igUnitVolume, u => Unit(u, new[] { 61023.7441, 35.3146667, 1.30795062, 264.172052, 1056.68821, 2113.37642, 33814.0227, 1, 1e6, 1e9, 1000, 1000 }, new[] { "in^3", "ft^3", "yd^3", "gal", "qt", "pt", "oz", "m^3", "cm^3", "mm^3", "L", "dm^3" }) },
            { UnitTypeConstants.igUnitDensity, u => Unit(u, new[] { 0.0624279606, 3.61272920e-5, 0.00194032033, 0.000161693361, 1, 0.001, 1e-6, 1e-9, 0.001, 1000, 1, 0.001, 1e-6 },
                new[] { "lbm/ft^3", "lbm/in^3", "slug/ft^3", "slinch/ft^3", "kg/m^3", "kg/dm^3", "kg/cm^3", "kg/mm^3", "kg/L", "g/m^3", "g/dm^3", "g/cm^3", "g/mm^3" }) },
        };

        private readonly Document _document;

        public UnitList(Document document)
        {
            _document = document;
        }

        private static Tuple<double, string> Unit(int units, double[] factors, string[] names)
        {
            return units >= 0 && units < factors.Length ? Tuple.Create(factors[units], names[units]) : Tuple.Create(1.0, "");
        }

        public object FormatUnit(int Index, double Dbus, object PrecisionConstant = null)
        {
            var type = (UnitTypeConstants)Index;
            var unit = _document.Data.Units.FirstOrDefault(x => x.Type == Index);
            var readout = unit != null && Readouts.ContainsKey(type) ? Readouts[type](unit.Units) : Tuple.Create(1.0, "");
            int digits = PrecisionConstant is int precision ? precision : 3;
            return (Dbus * readout.Item1).ToString("F" + digits, CultureInfo.CurrentCulture) + (readout.Item2.Length > 0 ? " " + readout.Item2 : "");
        }

        public IEnumerator GetEnumerator() => _document.Data.Units.Select(x => new UnitOfMeasure(_document, x)).ToList().GetEnumerator();
    }

    public class UnitOfMeasure : SolidEdge.Framework.Interop.UnitOfMeasure
    {
        private readonly Document _document;
        private readonly UnitData _data;

        public UnitOfMeasure(Document document, UnitData data)
        {
            _document = document;
            _data = data;
        }

        public UnitTypeConstants Type => (UnitTypeConstants)_data.Type;

        public int Units
        {
            get => _data.Units;
            set { _data.Units = value; _document.Changed(); }
        }
    }

    public class FaceStyles : SolidEdge.Framework.Interop.FaceStyles
    {
        private readonly Document _document;

        public FaceStyles(Document document)
        {
            _document = document;
        }

        public int Count => _document.Data.FaceStyles.Count;
        public object Item(object Index) => new FaceStyle(_document, StandIn.Index.Find(_document.Data.FaceStyles, Index, x => x.Name));
        public IEnumerator GetEnumerator() => _document.Data.FaceStyles.Select(x => new FaceStyle(_document, x)).ToList().GetEnumerator();
    }

    public class FaceStyle : SolidEdge.Framework.Interop.FaceStyle
    {
        private readonly Document _document;
        private readonly FaceStyleData _data;

        public FaceStyle(Document document, FaceStyleData data)
        {
            _document = document;
            _data = data;
        }

        public string StyleName { get => _data.Name; set { _data.Name = value; _document.Changed(); } }
        public int StyleID => _data.ID;
        public float AmbientRed { get => _data.Red; set { _data.Red = value; _document.Changed(); } }
        public float AmbientGreen { get => _data.Green; set { _data.Green = value; _document.Changed(); } }
        public float AmbientBlue { get => _data.Blue; set { _data.Blue = value; _document.Changed(); } }
    }

    public class CoordinateSystems : SEPart.CoordinateSystems
    {
        private readonly Document _document;

        public CoordinateSystems(Document document)
        {
            _document = document;
        }

        public int Count => _document.Data.CoordinateSystems.Count;
        public SEPart.CoordinateSystem Item(object Index) => new CoordinateSystem(_document, StandIn.Index.Find(_document.Data.CoordinateSystems, Index, x => x.Name));
        public IEnumerator GetEnumerator() => _document.Data.CoordinateSystems.Select(x => new CoordinateSystem(_document, x)).ToList().GetEnumerator();

        /// <summary>Matrix: 16 values, row by row, as a point goes [x y z 1] * M.</summary>
        public SEPart.CoordinateSystem AddByMatrix(ref Array Matrix)
        {
            var data = new NamedMatrix { Name = "Coordinate System " + (Count + 1), Matrix = Matrix.Cast<object>().Select(Convert.ToDouble).ToArray() };
            _document.Data.CoordinateSystems.Add(data);
            _document.Changed();
            return new CoordinateSystem(_document, data);
        }
    }

    public class CoordinateSystem : SEPart.CoordinateSystem
    {
        private readonly Document _document;

        public CoordinateSystem(Document document, NamedMatrix data)
        {
            _document = document;
            Data = data;
        }

        internal NamedMatrix Data { get; }
        public string DisplayName => Data.Name;

        /// <summary>Origin and the angles psi, theta, phi of the rotation Rz(phi) Ry(theta) Rx(psi) the matrix holds.</summary>
        public void GetOrientation(out object XOffset, out object YOffset, out object ZOffset, out object XRotation, out object YRotation, out object ZRotation, object RelativeToParent = null, object ZFirstRotation = null)
        {
            var m = Data.Matrix;
            XOffset = m[12];
            YOffset = m[13];
            ZOffset = m[14];
            XRotation = Math.Atan2(m[6], m[10]);
            YRotation = -Math.Asin(Math.Max(-1, Math.Min(1, m[2])));
            ZRotation = Math.Atan2(m[1], m[0]);
        }

        public void Delete()
        {
            _document.Data.CoordinateSystems.Remove(Data);
            _document.Changed();
        }
    }

    public class FamilyMembers : SEPart.FamilyMembers
    {
        private readonly Document _document;

        public FamilyMembers(Document document)
        {
            _document = document;
        }

        public SEPart.FamilyMember Item(object Index) => new FamilyMember(_document, StandIn.Index.Find(_document.Data.FamilyMembers, Index, x => x));
        public IEnumerator GetEnumerator() => _document.Data.FamilyMembers.Select(x => new FamilyMember(_document, x)).ToList().GetEnumerator();
    }

    /// <summary>A member of a family of parts: its document sits next to the family's file, named after the member.</summary>
    public class FamilyMember : SEPart.FamilyMember
    {
        private readonly Document _document;

        public FamilyMember(Document document, string name)
        {
            _document = document;
            DisplayName = name;
            DocumentName = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(document.FullName) ?? "", name + System.IO.Path.GetExtension(document.FullName));
        }

        public string DisplayName { get; }
        public string DocumentName { get; set; }
        public SEPart.FamilyMemberStatusConstants Status => System.IO.File.Exists(DocumentName) ? SEPart.FamilyMemberStatusConstants.seStatusUpToDate : SEPart.FamilyMemberStatusConstants.seStatusNotCreated;
    }
}
