// Stands in for the CAD system's solid geometry: a body is a set of disjoint axis-aligned boxes (meters), so
// booleans, volumes, areas, faces, ranges and mass properties are computed exactly from what the documents hold.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using SolidEdge.Geometry.Interop;

namespace SolidEdge.StandIn
{
    public static class Shape
    {
        private const double Eps = 1e-12;

        public static double[] Identity()
        {
            return new double[] { 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1 };
        }

        public static double Volume(IEnumerable<double[]> boxes)
        {
            return boxes.Sum(b => (b[3] - b[0]) * (b[4] - b[1]) * (b[5] - b[2]));
        }

        /// <summary>Outer area: the faces of all boxes less the faces two boxes share.</summary>
        public static double Area(IList<double[]> boxes)
        {
            double area = boxes.Sum(b => 2 * ((b[3] - b[0]) * (b[4] - b[1]) + (b[4] - b[1]) * (b[5] - b[2]) + (b[3] - b[0]) * (b[5] - b[2])));
            for (int i = 0; i < boxes.Count; i++)
            {
                for (int j = i + 1; j < boxes.Count; j++)
                {
                    area -= 2 * Contact(boxes[i], boxes[j]);
                }
            }
            return area;
        }

        private static double Contact(double[] a, double[] b)
        {
            for (int k = 0; k < 3; k++)
            {
                if (Math.Abs(a[k + 3] - b[k]) < 1e-9 || Math.Abs(b[k + 3] - a[k]) < 1e-9)
                {
                    int u = (k + 1) % 3, v = (k + 2) % 3;
                    return Overlap(a, b, u) * Overlap(a, b, v);
                }
            }
            return 0;
        }

        private static double Overlap(double[] a, double[] b, int k)
        {
            return Math.Max(0, Math.Min(a[k + 3], b[k + 3]) - Math.Max(a[k], b[k]));
        }

        public static List<double[]> Intersect(IEnumerable<double[]> a, IEnumerable<double[]> b)
        {
            var result = new List<double[]>();
            foreach (var x in a)
            {
                foreach (var y in b)
                {
                    var r = new double[6];
                    for (int k = 0; k < 3; k++)
                    {
                        r[k] = Math.Max(x[k], y[k]);
                        r[k + 3] = Math.Min(x[k + 3], y[k + 3]);
                    }
                    if (r[3] - r[0] > Eps && r[4] - r[1] > Eps && r[5] - r[2] > Eps)
                    {
                        result.Add(r);
                    }
                }
            }
            return result;
        }

        public static List<double[]> Subtract(IEnumerable<double[]> a, IEnumerable<double[]> b)
        {
            var result = a.Select(x => (double[])x.Clone()).ToList();
            foreach (var tool in b)
            {
                result = result.SelectMany(x => Cut(x, tool)).ToList();
            }
            return result;
        }

        public static List<double[]> Union(IEnumerable<double[]> a, IEnumerable<double[]> b)
        {
            var result = a.Select(x => (double[])x.Clone()).ToList();
            result.AddRange(Subtract(b, result));
            return result;
        }

        /// <summary>The parts of box r outside box t: at most six boxes.</summary>
        private static IEnumerable<double[]> Cut(double[] r, double[] t)
        {
            if (Intersect(new[] { r }, new[] { t }).Count == 0)
            {
                yield return r;
                yield break;
            }
            var rest = (double[])r.Clone();
            for (int k = 0; k < 3; k++)
            {
                if (t[k] > rest[k])
                {
                    var piece = (double[])rest.Clone();
                    piece[k + 3] = t[k];
                    rest[k] = t[k];
                    yield return piece;
                }
                if (t[k + 3] < rest[k + 3])
                {
                    var piece = (double[])rest.Clone();
                    piece[k] = t[k + 3];
                    rest[k + 3] = t[k + 3];
                    yield return piece;
                }
            }
        }

        /// <summary>Each box moved as [x y z 1] * M; a box that is turned becomes the box around it.</summary>
        public static List<double[]> Transform(IEnumerable<double[]> boxes, double[] m)
        {
            var result = new List<double[]>();
            foreach (var b in boxes)
            {
                var r = new[] { double.MaxValue, double.MaxValue, double.MaxValue, double.MinValue, double.MinValue, double.MinValue };
                for (int c = 0; c < 8; c++)
                {
                    double x = b[(c & 1) == 0 ? 0 : 3], y = b[(c & 2) == 0 ? 1 : 4], z = b[(c & 4) == 0 ? 2 : 5];
                    for (int k = 0; k < 3; k++)
                    {
                        double p = x * m[k] + y * m[4 + k] + z * m[8 + k] + m[12 + k];
                        r[k] = Math.Min(r[k], p);
                        r[k + 3] = Math.Max(r[k + 3], p);
                    }
                }
                result.Add(r);
            }
            return result;
        }

        public static double[] Multiply(double[] a, double[] b)
        {
            var r = new double[16];
            for (int i = 0; i < 4; i++)
            {
                for (int j = 0; j < 4; j++)
                {
                    for (int k = 0; k < 4; k++)
                    {
                        r[i * 4 + j] += a[i * 4 + k] * b[k * 4 + j];
                    }
                }
            }
            return r;
        }

        public static double[] Range(IList<double[]> boxes)
        {
            if (boxes.Count == 0)
            {
                return new double[6];
            }
            return new[] { boxes.Min(b => b[0]), boxes.Min(b => b[1]), boxes.Min(b => b[2]), boxes.Max(b => b[3]), boxes.Max(b => b[4]), boxes.Max(b => b[5]) };
        }

        /// <summary>
        /// Mass properties of the boxes at their densities: center, moments about the global axes (Ixx Iyy Izz Ixy Ixz Iyz),
        /// principal moments and axes about the center, radii of gyration.
        /// </summary>
        public static void MassProperties(IList<double[]> boxes, IList<double> densities, out double mass, out double[] center, out double[] global, out double[] principal, out double[] axes, out double[] radii)
        {
            mass = 0;
            center = new double[3];
            var t = new double[3, 3];
            for (int i = 0; i < boxes.Count; i++)
            {
                var b = boxes[i];
                double m = densities[i] * (b[3] - b[0]) * (b[4] - b[1]) * (b[5] - b[2]);
                mass += m;
                var c = new[] { (b[0] + b[3]) / 2, (b[1] + b[4]) / 2, (b[2] + b[5]) / 2 };
                var s = new[] { b[3] - b[0], b[4] - b[1], b[5] - b[2] };
                for (int k = 0; k < 3; k++)
                {
                    center[k] += m * c[k];
                    int u = (k + 1) % 3, v = (k + 2) % 3;
                    t[k, k] += m * (s[u] * s[u] + s[v] * s[v]) / 12 + m * (c[u] * c[u] + c[v] * c[v]);
                    t[u, v] -= m * c[u] * c[v];
                    t[v, u] -= m * c[u] * c[v];
                }
            }
            for (int k = 0; k < 3 && mass > 0; k++)
            {
                center[k] /= mass;
            }
            global = new[] { t[0, 0], t[1, 1], t[2, 2], -t[0, 1], -t[0, 2], -t[1, 2] };
            // About the center (parallel axes), then turned to its principal axes.
            var p = (double[,])t.Clone();
            for (int k = 0; k < 3; k++)
            {
                int u = (k + 1) % 3, v = (k + 2) % 3;
                p[k, k] -= mass * (center[u] * center[u] + center[v] * center[v]);
                p[u, v] += mass * center[u] * center[v];
                p[v, u] = p[u, v];
            }
            Jacobi(p, out principal, out axes);
            double total = mass;
            radii = principal.Select(x => total > 0 ? Math.Sqrt(Math.Max(0, x) / total) : 0).ToArray();
        }

        private static void Jacobi(double[,] a, out double[] values, out double[] vectors)
        {
            var v = new double[,] { { 1, 0, 0 }, { 0, 1, 0 }, { 0, 0, 1 } };
            for (int sweep = 0; sweep < 50; sweep++)
            {
                for (int p = 0; p < 2; p++)
                {
                    for (int q = p + 1; q < 3; q++)
                    {
                        if (Math.Abs(a[p, q]) < 1e-18)
                        {
                            continue;
                        }
                        double theta = (a[q, q] - a[p, p]) / (2 * a[p, q]);
                        double tan = Math.Sign(theta == 0 ? 1 : theta) / (Math.Abs(theta) + Math.Sqrt(theta * theta + 1));
                        double cos = 1 / Math.Sqrt(tan * tan + 1), sin = tan * cos;
                        for (int k = 0; k < 3; k++)
                        {
                            double akp = a[k, p], akq = a[k, q];
                            a[k, p] = cos * akp - sin * akq;
                            a[k, q] = sin * akp + cos * akq;
                        }
                        for (int k = 0; k < 3; k++)
                        {
                            double apk = a[p, k], aqk = a[q, k];
                            a[p, k] = cos * apk - sin * aqk;
                            a[q, k] = sin * apk + cos * aqk;
                            double vkp = v[k, p], vkq = v[k, q];
                            v[k, p] = cos * vkp - sin * vkq;
                            v[k, q] = sin * vkp + cos * vkq;
                        }
                    }
                }
            }
            values = new[] { a[0, 0], a[1, 1], a[2, 2] };
            vectors = new[] { v[0, 0], v[1, 0], v[2, 0], v[0, 1], v[1, 1], v[2, 1], v[0, 2], v[1, 2], v[2, 2] };
        }
    }

    /// <summary>A solid body of a model or construction. Its tag finds it from any document of the application.</summary>
    public class Body : SolidEdge.Geometry.Interop.Body, FacetCounts
    {
        private static int _lastTag;
        private static readonly Dictionary<int, WeakReference> _byTag = new Dictionary<int, WeakReference>();
        private readonly BodyData _data;
        private readonly Action _changed;

        public Body(BodyData data, Action changed)
        {
            _data = data;
            _changed = changed;
            lock (_byTag)
            {
                Tag = ++_lastTag;
                _byTag[Tag] = new WeakReference(this);
            }
        }

        public static Body FromTag(int tag)
        {
            lock (_byTag)
            {
                return _byTag.TryGetValue(tag, out WeakReference r) ? r.Target as Body : null;
            }
        }

        internal BodyData Data => _data;
        internal List<double[]> Boxes
        {
            get => _data.Boxes;
            set { _data.Boxes = value; _changed?.Invoke(); }
        }

        [System.Runtime.CompilerServices.IndexerName("Faces")]
        public object this[FeatureTopologyQueryTypeConstants QueryType]
        {
            get
            {
                bool planes = QueryType == FeatureTopologyQueryTypeConstants.igQueryAll || QueryType == FeatureTopologyQueryTypeConstants.igQueryPlane;
                return new Faces(planes ? GetFaces() : new List<Face>());
            }
        }

        public double Volume => Shape.Volume(_data.Boxes);
        public int Tag { get; }

        public bool Visible
        {
            get => _data.Visible;
            set { _data.Visible = value; _changed?.Invoke(); }
        }

        public FacetCounts FacetCount => this;

        /// <summary>Twelve triangles a box, whatever the tolerance.</summary>
        int FacetCounts.this[double Tolerance] => 12 * _data.Boxes.Count;

        public void GetReferenceKey(ref Array ReferenceKey, out object KeySize)
        {
            ReferenceKey = new byte[] { 1, (byte)Tag, (byte)(Tag >> 8), (byte)(Tag >> 16) };
            KeySize = ReferenceKey.Length;
        }

        public void GetExactRange(ref Array MinRangePoint, ref Array MaxRangePoint)
        {
            var r = Shape.Range(_data.Boxes);
            MinRangePoint = new[] { r[0], r[1], r[2] };
            MaxRangePoint = new[] { r[3], r[4], r[5] };
        }

        public void SetFacesStyle(int NumFaces, ref Array Faces, object FaceStyle)
        {
            // NumFaces and Faces are ignored, and the style is stored for the whole body. Solid
            // Edge, by contrast, styles only the faces passed in.
            _data.StyleID = ((SolidEdge.Framework.Interop.FaceStyle)FaceStyle).StyleID;
            _changed?.Invoke();
        }

        /// <summary>
        /// Each box lists its own six faces, so where two boxes of one body touch, both touching
        /// faces appear in the result. A real Solid Edge body has no such inner faces. Shape.Area,
        /// by contrast, leaves shared faces out.
        /// </summary>
        private List<Face> GetFaces()
        {
            var faces = new List<Face>();
            foreach (var b in _data.Boxes)
            {
                for (int k = 0; k < 3; k++)
                {
                    foreach (double at in new[] { b[k], b[k + 3] })
                    {
                        var min = (double[])b.Clone();
                        var max = (double[])b.Clone();
                        min[k] = at;
                        max[k + 3] = at;
                        faces.Add(new Face(faces.Count + 1, new[] { min[0], min[1], min[2] }, new[] { max[3], max[4], max[5] }));
                    }
                }
            }
            return faces;
        }
    }

    public class Faces : SolidEdge.Geometry.Interop.Faces
    {
        private readonly List<Face> _faces;

        public Faces(List<Face> faces)
        {
            _faces = faces;
        }

        public int Count => _faces.Count;

        public object Item(object index)
        {
            return _faces[Convert.ToInt32(index) - 1];
        }

        public IEnumerator GetEnumerator()
        {
            return _faces.GetEnumerator();
        }
    }

    /// <summary>A plane face of a box.</summary>
    public class Face : SolidEdge.Geometry.Interop.Face
    {
        private static int _lastTag;
        private readonly double[] _min;
        private readonly double[] _max;

        public Face(int id, double[] min, double[] max)
        {
            ID = id;
            Tag = System.Threading.Interlocked.Increment(ref _lastTag);
            _min = min;
            _max = max;
        }

        public GNTTypePropertyConstants Type => GNTTypePropertyConstants.igPlane;
        public double Area => Enumerable.Range(0, 3).Select(k => _max[k] - _min[k]).Where(x => x > 0).Aggregate(1.0, (a, x) => a * x);
        public int ID { get; }
        public int Tag { get; }

        public void GetExactRange(ref Array MinRangePoint, ref Array MaxRangePoint)
        {
            MinRangePoint = (double[])_min.Clone();
            MaxRangePoint = (double[])_max.Clone();
        }
    }
}
