// Stands in for the CAD system's material table (Application.GetMaterialTable): the materials of the library file
// Materials.xml next to the program; giving a document a material sets its Material property and its density.
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace SolidEdge.StandIn
{
    public class MatTable
    {
        private const int DensityIndex = 3;
        private readonly XElement[] _materials;

        public MatTable()
        {
            string library = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Materials.xml");
            _materials = XDocument.Load(library).Root.Elements("Material").ToArray();
        }

        public void GetMaterialList(ref int NumMaterials, ref object MaterialList)
        {
            MaterialList = _materials.Select(x => (object)(string)x.Attribute("Name")).ToArray();
            NumMaterials = _materials.Length;
        }

        public void GetMatPropValue(string MaterialName, int PropIndex, ref object PropValue)
        {
            // Only the density index gives a value here; every other property index gives null.
            // The Solid Edge material table also holds further properties, such as face style and
            // thermal values.
            PropValue = PropIndex == DensityIndex ? (object)(double)Find(MaterialName).Attribute("Density") : null;
        }

        public void ApplyMaterialToDoc(object Document, string MaterialName)
        {
            DocumentData data = ((Document)Document).Data;
            data.PropertySets.First(x => x.Name == "MechanicalModeling").Properties.First(x => x.Name == "Material").Set(MaterialName);
            data.Variables.First(x => x.Name == "PhysicalProperties_Density").Value = (double)Find(MaterialName).Attribute("Density");
        }

        private XElement Find(string name)
        {
            return _materials.FirstOrDefault(x => string.Equals((string)x.Attribute("Name"), name, StringComparison.OrdinalIgnoreCase))
                ?? throw new ArgumentException("No material " + name + " in the material table.");
        }
    }
}
