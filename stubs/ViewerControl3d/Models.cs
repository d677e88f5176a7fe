// Stands in for the CAD viewer control's model types: the viewer modes, the camera and the bounding box.
using System;

namespace ViewerControl3d.Models
{
    public enum ViewControl3dModes
    {
        None,
        Pan,
        Rotate,
        Zoom,
        Fit
    }

    /// <summary>Rotations in degrees about x, y and z (z first), the zoom factor and the pan offset in pixels.</summary>
    public class CameraPosition
    {
        public float Rx, Ry, Rz;
        public float Zoom = 1f;
        public float PanX, PanY;

        public CameraPosition Clone() => (CameraPosition)MemberwiseClone();
    }

    /// <summary>Axis-aligned box in model units; + gives the box around both.</summary>
    public class BoundingBox
    {
        public double[] Min { get; }
        public double[] Max { get; }

        public BoundingBox(int value) : this(new double[] { value, value, value }, new double[] { value, value, value })
        {
        }

        public BoundingBox(double[] min, double[] max)
        {
            Min = min;
            Max = max;
        }

        public static BoundingBox operator +(BoundingBox a, BoundingBox b)
        {
            if (a == null) return b;
            if (b == null) return a;
            var min = new double[3];
            var max = new double[3];
            for (int k = 0; k < 3; k++)
            {
                min[k] = Math.Min(a.Min[k], b.Min[k]);
                max[k] = Math.Max(a.Max[k], b.Max[k]);
            }
            return new BoundingBox(min, max);
        }
    }
}
