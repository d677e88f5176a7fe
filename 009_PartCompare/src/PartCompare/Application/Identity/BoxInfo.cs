using System;
using System.Collections.Generic;
using System.Linq;

namespace PartCompare.Application.Identity
{
    /// <summary>
    /// Bounding box that specifies minimum and maximum coordinates.
    /// </summary>
    internal class BoxInfo
    {
        /// <summary>
        /// IDs of entities specified by bounding box.
        /// </summary>
        public HashSet<byte> IDs { get; set; } = new HashSet<byte>();

        /// <summary>
        /// Range of box.
        /// </summary>
        private readonly double[] _range = new double[] {
                double.MaxValue, double.MaxValue, double.MaxValue,
                double.MinValue, double.MinValue, double.MinValue
            };

        /// <summary>
        /// Initializes a new instance of the <see cref="BoxInfo" /> class.
        /// </summary>
        public BoxInfo()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="BoxInfo" /> class based on specified SolidEdge body.
        /// </summary>
        /// <param name="body"></param>
        public BoxInfo(SolidEdge.Geometry.Interop.Body body)
        {
            // The reference key is read only to take its second byte as this box's ID; a key
            // shorter than two bytes makes GetValue(1) throw.
            object bodyTag = 0;
            Array refKey = Array.CreateInstance(typeof(byte), 0);
            body.GetReferenceKey(ref refKey, out bodyTag);
            IDs.Add((byte)refKey.GetValue(1));

            // Three-element arrays receive x, y, z of the body's exact minimum and maximum
            // corners.
            Array minPoint = Array.CreateInstance(typeof(double), 3);
            Array maxPoint = Array.CreateInstance(typeof(double), 3);
            body.GetExactRange(ref minPoint, ref maxPoint);
            // Replaces the empty default range, so the box holds exactly the body's extent:
            // indices 0 to 2 are the minimum corner and 3 to 5 the maximum.
            _range = new double[] {
                    (double)minPoint.GetValue(0), (double)minPoint.GetValue(1), (double)minPoint.GetValue(2),
                    (double)maxPoint.GetValue(0), (double)maxPoint.GetValue(1), (double)maxPoint.GetValue(2),
                };
        }

        /// <summary>
        /// The sum operator merges two bounding boxes into one.
        /// </summary>
        /// <param name="a"></param>
        /// <param name="b"></param>
        /// <returns></returns>
        public static BoxInfo operator +(BoxInfo a, BoxInfo b)
        {
            // The operator mutates and returns the left operand rather than building a new box, so
            // after a = a + b both names refer to the same merged object.
            a.IDs.UnionWith(b.IDs);
            // Componentwise minimum of the low corners and maximum of the high corners; merging
            // with a default box leaves the other box's range unchanged because its start values
            // are MaxValue and MinValue.
            a._range[0] = Math.Min(a._range[0], b._range[0]);
            a._range[1] = Math.Min(a._range[1], b._range[1]);
            a._range[2] = Math.Min(a._range[2], b._range[2]);
            a._range[3] = Math.Max(a._range[3], b._range[3]);
            a._range[4] = Math.Max(a._range[4], b._range[4]);
            a._range[5] = Math.Max(a._range[5], b._range[5]);
            return a;
        }

        /// <summary>
        /// Returns boolean value if is equal to another BoxInfo instance or not.
        /// </summary>
        /// <param name="other"></param>
        /// <returns></returns>
        public bool Equals(BoxInfo other)
        {
            if (other == null)
            {
                return false;
            }

            if (_range.Length != other._range.Length)
            {
                return false;
            }

            for (int i = 0; i < _range.Length; i++)
            {
                // Equality allows each of the six coordinates to differ by up to BoxTolerance; the
                // IDs are not compared.
                if (Math.Abs(_range[i] - other._range[i]) > AppConstants.BoxTolerance)
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Returns boolean value (if is equal to another instance or not.
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            var p = obj as BoxInfo;

            if (p == null)
            {
                return false;
            }

            return Equals(p);
        }

        /// <summary>
        /// Returns hash code of instance.
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode()
        {
            // Equals uses a tolerance, which no rounding of the coordinates can follow, so every
            // box shares one hash and hashed collections fall back to Equals.
            return _range.Length.GetHashCode();
        }
    }
}
