using System;

namespace PartCompare.Application.Identity
{
    /// <summary>
    /// Provides info about SolidEdge face.
    /// </summary>
    public class FaceInfo : IEquatable<FaceInfo>
    {
        /// <summary>
        /// Unique identifier of face.
        /// </summary>
        public int ID { get; private set; }

        /// <summary>
        /// Tag of face.
        /// </summary>
        public int Tag { get; private set; }

        /// <summary>
        /// Name of body parent of this face.
        /// </summary>
        public string BodyName { get; private set; }

        /// <summary>
        /// String representation of face info to calc hash.
        /// </summary>
        private string _hashStr;

        /// <summary>
        /// Initializes a new instance of the <see cref="FaceInfo" /> class based on SolidEdge face.
        /// </summary>
        /// <param name="face"></param>
        /// <param name="bodyName"></param>
        public FaceInfo(SolidEdge.Geometry.Interop.Face face, string bodyName)
        {
            // ID, Tag and BodyName are kept for lookup but take no part in equality or hashing.
            ID = face.ID;
            Tag = face.Tag;
            BodyName = bodyName;
            Array minPoint = Array.CreateInstance(typeof(double), 3);
            Array maxPoint = Array.CreateInstance(typeof(double), 3);
            face.GetExactRange(ref minPoint, ref maxPoint);

            // The fingerprint joins face type, area and exact range corners, each rounded to six
            // significant digits, so faces from different documents match when geometry agrees to
            // that precision.
            _hashStr = string.Format("{0}:{1}:{2}-{3}-{4}:{5}-{6}-{7}",
                face.Type, DoubleToString(face.Area),
                DoubleToString(minPoint.GetValue(0)), DoubleToString(minPoint.GetValue(1)), DoubleToString(minPoint.GetValue(2)),
                DoubleToString(maxPoint.GetValue(0)), DoubleToString(maxPoint.GetValue(1)), DoubleToString(maxPoint.GetValue(2)));
        }

        /// <summary>
        /// Converts double to string.
        /// </summary>
        /// <param name="val"></param>
        /// <returns></returns>
        private string DoubleToString(object val)
        {
            // E6 keeps seven significant digits in scientific form, e.g. 25.0 becomes
            // "2.500000E+001".
            return ((double)val).ToString("E6");
        }

        /// <summary>
        /// Compares values of current instance with specified one.
        /// </summary>
        /// <param name="other"></param>
        /// <returns></returns>
        public bool Equals(FaceInfo other)
        {
            if (other == null)
            {
                return false;
            }

            // Equality is exact string comparison of the fingerprints, consistent with
            // GetHashCode, so FaceInfo works as a dictionary or set key.
            if (_hashStr == other._hashStr)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Compares values of current instance with specified one.
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            var p = obj as FaceInfo;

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
            return _hashStr.GetHashCode();
        }
    }
}
