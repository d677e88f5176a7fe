// Stands in for the CAD system's modeling of part documents: design bodies (Models), construction bodies and the
// features made on them (copies of other parts, union, subtract, intersect), computed on the box bodies of Geometry.cs.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SEPart = SolidEdge.Part.Interop;

namespace SolidEdge.StandIn
{
    /// <summary>A named body of a model document: a design body (Model) or a construction body.</summary>
    public class Model : SEPart.Model, SEPart.ConstructionModel
    {
        private readonly ModelDocument _document;

        public Model(ModelDocument document, BodyData data)
        {
            _document = document;
            Data = data;
            Solid = new Body(data, () => document.Changed(true));
        }

        internal BodyData Data { get; }
        internal Body Solid { get; }
        public object Body => Solid;
        public bool IsBodyActive => Data.Boxes.Count > 0;

        public string BodyName
        {
            get => Data.Name;
            set { Data.Name = value; _document.Changed(); }
        }

        public SEPart.Unions Unions => new Booleans(_document, this, Shape.Union);
        public SEPart.Subtracts Subtracts => new Booleans(_document, this, Shape.Subtract);
        public SEPart.Intersects Intersects => new Booleans(_document, this, Shape.Intersect);

        /// <summary>Status 1: the values are computed now from the body and its density: that of the part it was copied from, else the document's.</summary>
        public void GetPhysicalProperties(out int Status, out double Density, out double Accuracy, out double Volume, out double Area, out double Mass, ref Array CenterOfGravity, ref Array CenterOfVolume, ref Array GlobalMomentsOfInertia, ref Array PrincipalMomentsOfInertia, ref Array PrincipalAxes, ref Array RadiiOfGyration, out double RelativeAccuracyAchieved)
        {
            Density = Data.Density > 0 ? Data.Density : _document.Density;
            Accuracy = _document.Data.Variables.FirstOrDefault(x => x.Name == "PhysicalProperties_Accuracy")?.Value ?? 0.99;
            ComputePhysicalProperties(Density, Accuracy, out Volume, out Area, out Mass, ref CenterOfGravity, ref CenterOfVolume, ref GlobalMomentsOfInertia, ref PrincipalMomentsOfInertia, ref PrincipalAxes, ref RadiiOfGyration, out RelativeAccuracyAchieved, out Status);
        }

        public void ComputePhysicalProperties(double Density, double Accuracy, out double Volume, out double Area, out double Mass, ref Array CenterOfGravity, ref Array CenterOfVolume, ref Array GlobalMomentsOfInertia, ref Array PrincipalMomentsOfInertia, ref Array PrincipalAxes, ref Array RadiiOfGyration, out double RelativeAccuracyAchieved, out int Status)
        {
            Volume = Shape.Volume(Data.Boxes);
            Area = Shape.Area(Data.Boxes);
            Shape.MassProperties(Data.Boxes, Data.Boxes.Select(x => Density).ToList(), out Mass, out double[] center, out double[] global, out double[] principal, out double[] axes, out double[] radii);
            CenterOfGravity = center;
            CenterOfVolume = (double[])center.Clone();
            GlobalMomentsOfInertia = global;
            PrincipalMomentsOfInertia = principal;
            PrincipalAxes = axes;
            RadiiOfGyration = radii;
            RelativeAccuracyAchieved = Accuracy;
            Status = 1;
        }
    }

    public class Models : SEPart.Models, SEPart.ToggleToDesigns
    {
        private readonly ModelDocument _document;
        private readonly List<Model> _models;

        public Models(ModelDocument document)
        {
            _document = document;
            _models = document.Data.Models.Select(x => new Model(document, x)).ToList();
        }

        public int Count => _models.Count;
        public IEnumerator GetEnumerator() => _models.ToList().GetEnumerator();
        public SEPart.Model Item(object Index) => StandIn.Index.Find(_models, Index, x => x.BodyName);
        public SEPart.ToggleToDesigns ToggleToDesigns => this;

        public void AddBody(SEPart.AddBodyTypeConstants igBodyType, string BodyName)
        {
            Add(new BodyData { Name = BodyName });
        }

        /// <summary>Adds the shape of the body with that tag (from any open document) to the last design body.</summary>
        public SEPart.Model AddBodyByTag(int nBodyTag)
        {
            var body = Body.FromTag(nBodyTag) ?? throw new System.Runtime.InteropServices.COMException($"No body has the tag {nBodyTag}.");
            var target = _models.LastOrDefault() ?? Add(new BodyData { Name = "Design Body" });
            target.Solid.Boxes = Shape.Union(target.Data.Boxes, body.Boxes);
            return target;
        }

        /// <summary>Copies the design bodies of a part, sheet metal or assembly file, moved by the coordinate system's matrix.</summary>
        public SEPart.Model AddCopiedPartEx(string FileName, object XScale = null, object YScale = null, object ZScale = null, object MirrorOrFlattenPlane = null, object Flatten = null, object FamilyOfPartsMember = null, object CoordinateSystem = null, object MergeIntoSingleBody = null, string ConfigName = null, object DeleteVoids = null)
        {
            // Only FileName, CoordinateSystem and MergeIntoSingleBody are used; the scale factors
            // and mirror plane, which Solid Edge applies to the copy, are ignored here, so copied
            // bodies keep their size and handedness.
            var bodies = Copies.Of(_document.App, FileName, CoordinateSystem);
            if (MergeIntoSingleBody is bool merge && merge && bodies.Count > 0)
            {
                bodies = new List<BodyData> { new BodyData { Name = Path.GetFileNameWithoutExtension(FileName), Density = bodies[0].Density, Boxes = bodies.Aggregate(new List<double[]>(), (a, b) => Shape.Union(a, b.Boxes)) } };
            }
            Model last = null;
            foreach (var body in bodies)
            {
                last = Add(body);
            }
            return last;
        }

        /// <summary>Models a block: how a user of the stand-in gives a part its shape (corners in meters).</summary>
        public SEPart.Model AddBlock(string BodyName, double[] Min, double[] Max)
        {
            return Add(new BodyData { Name = BodyName, Boxes = { new[] { Min[0], Min[1], Min[2], Max[0], Max[1], Max[2] } } });
        }

        /// <summary>Construction bodies become design bodies.</summary>
        SEPart.ToggleToDesign SEPart.ToggleToDesigns.Add(int NumOfBodies, ref Array BodyArray)
        {
            var constructions = (Constructions)_document.Constructions;
            foreach (var body in BodyArray.OfType<Body>())
            {
                var construction = constructions.Remove(body);
                if (construction != null)
                {
                    _document.Data.Models.Add(construction.Data);
                    _models.Add(construction);
                }
            }
            _document.Changed(true);
            // Returns null in this stub, whereas Solid Edge returns the ToggleToDesign feature it
            // created.
            return null;
        }

        /// <summary>
        /// Always null here: no ToggleToDesign features are kept to look up, unlike Solid Edge's
        /// collection.
        /// </summary>
        SEPart.ToggleToDesign SEPart.ToggleToDesigns.Item(object Index) => null;

        private Model Add(BodyData data)
        {
            var model = new Model(_document, data);
            _document.Data.Models.Add(data);
            _models.Add(model);
            _document.Changed(true);
            return model;
        }
    }

    public class Constructions : SEPart.Constructions, SEPart.CopyConstructions
    {
        private readonly ModelDocument _document;
        private readonly List<Model> _items;

        public Constructions(ModelDocument document)
        {
            _document = document;
            _items = document.Data.Constructions.Select(x => new Model(document, x)).ToList();
        }

        public int Count => _items.Count;
        public IEnumerator GetEnumerator() => _items.ToList().GetEnumerator();
        public SEPart.ConstructionModel Item(object Index) => StandIn.Index.Find(_items, Index, x => x.BodyName);
        public SEPart.CopyConstructions CopyConstructions => this;
        /// <summary>
        /// Always null in this stub; the copy features made by Add are not listed, whereas Solid
        /// Edge's collection returns them.
        /// </summary>
        SEPart.CopyConstruction SEPart.CopyConstructions.Item(object Index) => null;

        /// <summary>Each design body of the file becomes a construction body, moved by the coordinate system's matrix.</summary>
        public SEPart.CopyConstruction Add(string FileName, object XScale = null, object YScale = null, object ZScale = null, object MirrorPlane = null, object FamilyOfPartsMember = null, object CoordinateSystem = null, object IncludeDesignBody = null, object IncludeConstructionSolidBodies = null, object IncludeConstructionSurfaceBodies = null, object IncludeConstructionCurveBodies = null, object NumberOfIncludeBodies = null, object IncludeBodies = null, object CopyColors = null)
        {
            // Only FileName and CoordinateSystem are used; the scale and mirror arguments, the
            // body include filters and CopyColors are ignored, so every design body of the file is
            // copied unscaled, whereas Solid Edge applies them.
            var added = Copies.Of(_document.App, FileName, CoordinateSystem).Select(Add).ToList();
            return new Feature(added.Count > 0, "The file has no bodies to copy.", () => added.ForEach(x => Remove(x.Solid)));
        }

        internal Model Add(BodyData data)
        {
            var model = new Model(_document, data);
            _document.Data.Constructions.Add(data);
            _items.Add(model);
            _document.Changed(true);
            return model;
        }

        internal Model Remove(Body body)
        {
            var model = _items.FirstOrDefault(x => x.Solid == body);
            if (model != null)
            {
                _items.Remove(model);
                _document.Data.Constructions.Remove(model.Data);
                _document.Changed(true);
            }
            return model;
        }
    }

    /// <summary>The union, subtract or intersect features of one target body: the target takes the result, the tools stay.</summary>
    public class Booleans : SEPart.Unions, SEPart.Subtracts, SEPart.Intersects
    {
        private readonly ModelDocument _document;
        private readonly Model _target;
        private readonly Func<IEnumerable<double[]>, IEnumerable<double[]>, List<double[]>> _operation;

        public Booleans(ModelDocument document, Model target, Func<IEnumerable<double[]>, IEnumerable<double[]>, List<double[]>> operation)
        {
            _document = document;
            _target = target;
            _operation = operation;
        }

        /// <summary>
        /// No features are ever listed here: enumeration is empty and each Item below gives null,
        /// whereas in Solid Edge these collections hold the body's union, subtract and intersect
        /// features.
        /// </summary>
        public IEnumerator GetEnumerator() => Enumerable.Empty<object>().GetEnumerator();
        SEPart.Union SEPart.Unions.Item(object Index) => null;
        SEPart.Subtract SEPart.Subtracts.Item(object Index) => null;
        SEPart.Intersect SEPart.Intersects.Item(object Index) => null;

        SEPart.Union SEPart.Unions.Add(int nNumTargets, ref Array TargetArray, int nNumTools, ref Array ToolsArray, SEPart.SETargetDesignBodyOption TargetDesignBodyOption, SEPart.SETargetConstructionBodyOption TargetConstructionBodyOption)
            => Apply(TargetArray, ToolsArray);

        SEPart.Subtract SEPart.Subtracts.Add(int nNumTargets, ref Array TargetArray, int nNumTools, ref Array ToolsArray, ref Array DirectionArray, SEPart.SETargetDesignBodyOption TargetDesignBodyOption, SEPart.SETargetConstructionBodyOption TargetConstructionBodyOption)
            => Apply(TargetArray, ToolsArray);

        SEPart.Intersect SEPart.Intersects.Add(int nNumTargets, ref Array TargetArray, int nNumTools, ref Array ToolsArray, SEPart.SETargetDesignBodyOption TargetDesignBodyOption, SEPart.SETargetConstructionBodyOption TargetConstructionBodyOption)
            => Apply(TargetArray, ToolsArray);

        /// <summary>An empty result is kept and reported as a warning; Delete gives the targets their shapes back.</summary>
        private Feature Apply(Array targets, Array tools)
        {
            var tool = tools.OfType<Body>().Aggregate(new List<double[]>(), (a, b) => Shape.Union(a, b.Boxes));
            var before = new List<Tuple<Body, List<double[]>>>();
            foreach (var target in targets.OfType<Body>().DefaultIfEmpty(_target.Solid))
            {
                before.Add(Tuple.Create(target, target.Boxes));
                target.Boxes = _operation(target.Boxes, tool);
            }
            bool ok = before.All(x => x.Item1.Boxes.Count > 0);
            return new Feature(ok, "The result of the boolean operation is empty.", () => before.ForEach(x => x.Item1.Boxes = x.Item2), SEPart.FeatureStatusConstants.igFeatureWarned);
        }
    }

    public class Feature : SEPart.Union, SEPart.Subtract, SEPart.Intersect, SEPart.CopyConstruction
    {
        private readonly bool _ok;
        private readonly string _problem;
        private readonly SEPart.FeatureStatusConstants _failure;
        private Action _undo;

        public Feature(bool ok, string problem, Action undo, SEPart.FeatureStatusConstants failure = SEPart.FeatureStatusConstants.igFeatureFailed)
        {
            _ok = ok;
            _problem = problem;
            _undo = undo;
            _failure = failure;
        }

        public void Delete()
        {
            _undo?.Invoke();
            _undo = null;
        }

        public SEPart.FeatureStatusConstants GetStatusEx(out object Description)
        {
            Description = _ok ? string.Empty : _problem;
            return _ok ? SEPart.FeatureStatusConstants.igFeatureOK : _failure;
        }
    }

    /// <summary>The design bodies of a document file in the coordinates of its top: assemblies bring their parts in place.</summary>
    internal static class Copies
    {
        public static List<BodyData> Of(Application app, string fileName, object coordinateSystem)
        {
            return Of(app, fileName, (coordinateSystem as CoordinateSystem)?.Data.Matrix ?? Shape.Identity());
        }

        public static List<BodyData> Of(Application app, string fileName, double[] matrix)
        {
            return Bodies(app, fileName, matrix, "", 0);
        }

        private static List<BodyData> Bodies(Application app, string fileName, double[] matrix, string prefix, int depth)
        {
            var data = app.Read(fileName);
            double density = data.Variables.FirstOrDefault(x => x.Name == "PhysicalProperties_Density")?.Value ?? 0;
            var result = data.Models.Select(x => new BodyData { Name = prefix + x.Name, Visible = x.Visible, StyleID = x.StyleID, Density = density, Boxes = Shape.Transform(x.Boxes, matrix) }).ToList();
            if (depth < 20)
            {
                foreach (var occurrence in data.Occurrences)
                {
                    string path = AssemblyDocument.Resolve(Document.WithoutMember(fileName), occurrence.FileName);
                    if (File.Exists(path))
                    {
                        result.AddRange(Bodies(app, path, Shape.Multiply(occurrence.Matrix, matrix), occurrence.Name + ":", depth + 1));
                    }
                }
            }
            return result;
        }
    }
}
