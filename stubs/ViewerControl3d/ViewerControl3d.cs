// Stands in for the CAD viewer control (a renderer): draws the box bodies of a stand-in CAD document in a plain
// orthographic view (faces shaded in their body's face style), with pan/rotate/zoom/fit modes, a camera other
// viewers can copy, the model's bounding box, a background colour and SaveImage writing the view to an image file.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using SolidEdge.StandIn;
using ViewerControl3d.Models;

namespace ViewerControl3d
{
    public class ViewerControl3d : Control
    {
        private readonly List<Quad> _faces = new List<Quad>();
        private CameraPosition _camera = new CameraPosition { Rx = -60f, Rz = -45f };
        private ViewControl3dModes _mode;
        private Point _lastMouse;

        public event EventHandler VisualDataLoaded;

        public ViewerControl3d(IntPtr appPtr)
        {
            DoubleBuffered = true;
            BackColor = Color.White;
        }

        public string FileId { get; private set; }
        public int CSIndex { get; private set; } = 1;
        public BoundingBox BoundingBox { get; set; }
        public bool ShowAxes { get; set; }

        public void LoadData(string path, int csIndex = 1, Dictionary<string, int[]> exceptFaces = null)
        {
            _faces.Clear();
            FileId = null;
            CSIndex = csIndex;
            if (!string.IsNullOrEmpty(path) && File.Exists(path))
            {
                var data = DocumentFile.Load(path);
                var cs = csIndex >= 1 && csIndex <= data.CoordinateSystems.Count ? data.CoordinateSystems[csIndex - 1].Matrix : null;
                foreach (var body in data.Models.Where(x => x.Visible))
                {
                    var style = data.FaceStyles.FirstOrDefault(x => x.ID == body.StyleID);
                    var color = style == null ? Color.Silver : Color.FromArgb((int)(style.Red * 255), (int)(style.Green * 255), (int)(style.Blue * 255));
                    var except = exceptFaces != null && body.Name != null && exceptFaces.TryGetValue(body.Name, out int[] ids) ? ids : new int[0];
                    AddBoxFaces(body.Boxes, cs, color, except);
                }
                FileId = Path.GetFullPath(path).ToLowerInvariant() + "|" + File.GetLastWriteTimeUtc(path).Ticks;
                var points = _faces.SelectMany(x => x.Corners).ToList();
                BoundingBox = points.Count == 0 ? new BoundingBox(0)
                    : new BoundingBox(Enumerable.Range(0, 3).Select(k => points.Min(p => p[k])).ToArray(), Enumerable.Range(0, 3).Select(k => points.Max(p => p[k])).ToArray());
            }
            Invalidate();
            VisualDataLoaded?.Invoke(this, EventArgs.Empty);
        }

        public void SetBackgroundColor(Color color)
        {
            BackColor = color;
            Invalidate();
        }

        public void SetMode(ViewControl3dModes mode)
        {
            if (mode == ViewControl3dModes.Fit)
            {
                _camera.Zoom = 1f;
                _camera.PanX = _camera.PanY = 0f;
                Invalidate();
                return;
            }
            _mode = mode;
        }

        public CameraPosition GetCameraPosition() => _camera.Clone();

        public void SetCameraPosition(CameraPosition camera)
        {
            _camera = camera.Clone();
            Invalidate();
        }

        /// <summary>Writes the model seen with the given rotation (degrees) and zoom to an image file (format by extension, PNG otherwise).</summary>
        public void SaveImage(string path, string viewName, float rx, float ry, float rz, float zoom)
        {
            // A viewer kept out of sight (no size of its own) renders at a plain default size.
            var size = Width >= 64 && Height >= 64 ? Size : new Size(640, 480);
            using (var bitmap = new Bitmap(size.Width, size.Height))
            using (var g = Graphics.FromImage(bitmap))
            {
                Render(g, size, new CameraPosition { Rx = rx, Ry = ry, Rz = rz, Zoom = zoom });
                bitmap.Save(path, FormatOf(path));
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Render(e.Graphics, ClientSize, _camera);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            _lastMouse = e.Location;
            base.OnMouseDown(e);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            if (e.Button != MouseButtons.None)
            {
                float dx = e.X - _lastMouse.X, dy = e.Y - _lastMouse.Y;
                if (_mode == ViewControl3dModes.Rotate || (_mode == ViewControl3dModes.None && e.Button == MouseButtons.Left))
                {
                    _camera.Rz += dx / 2f;
                    _camera.Rx += dy / 2f;
                }
                else if (_mode == ViewControl3dModes.Pan || e.Button == MouseButtons.Right)
                {
                    _camera.PanX += dx;
                    _camera.PanY += dy;
                }
                else if (_mode == ViewControl3dModes.Zoom)
                {
                    _camera.Zoom = Math.Max(0.05f, _camera.Zoom * (float)Math.Pow(1.01, -dy));
                }
                _lastMouse = e.Location;
                Invalidate();
            }
            base.OnMouseMove(e);
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            _camera.Zoom = Math.Max(0.05f, _camera.Zoom * (e.Delta > 0 ? 1.1f : 1f / 1.1f));
            Invalidate();
            base.OnMouseWheel(e);
        }

        private void AddBoxFaces(IEnumerable<double[]> boxes, double[] cs, Color color, int[] except)
        {
            int id = 0;
            foreach (var b in boxes)
            {
                // Same numbering as the stand-in CAD's faces: per box, per axis, the low then the high side.
                for (int k = 0; k < 3; k++)
                {
                    foreach (double at in new[] { b[k], b[k + 3] })
                    {
                        id++;
                        if (except.Contains(id))
                        {
                            continue;
                        }
                        int u = (k + 1) % 3, v = (k + 2) % 3;
                        var corners = new[] { new[] { b[u], b[v] }, new[] { b[u + 3], b[v] }, new[] { b[u + 3], b[v + 3] }, new[] { b[u], b[v + 3] } }
                            .Select(c => { var p = new double[3]; p[k] = at; p[u] = c[0]; p[v] = c[1]; return ToLocal(p, cs); }).ToArray();
                        _faces.Add(new Quad { Corners = corners, Color = color });
                    }
                }
            }
        }

        /// <summary>A point [x y z 1] * M is in model space; the inverse of the rigid M gives it in the coordinate system.</summary>
        private static double[] ToLocal(double[] p, double[] m)
        {
            if (m == null)
            {
                return p;
            }
            var d = new[] { p[0] - m[12], p[1] - m[13], p[2] - m[14] };
            return Enumerable.Range(0, 3).Select(j => d[0] * m[j * 4] + d[1] * m[j * 4 + 1] + d[2] * m[j * 4 + 2]).ToArray();
        }

        private void Render(Graphics g, Size size, CameraPosition camera)
        {
            g.Clear(BackColor);
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            var box = BoundingBox;
            if (_faces.Count == 0 || box == null)
            {
                return;
            }
            var center = Enumerable.Range(0, 3).Select(k => (box.Min[k] + box.Max[k]) / 2).ToArray();
            var extent = Math.Max(1e-9, Enumerable.Range(0, 3).Max(k => box.Max[k] - box.Min[k]));
            var scale = 0.6 * Math.Min(size.Width, size.Height) / extent * camera.Zoom;
            Func<double[], double[]> view = p => Rotate(new[] { p[0] - center[0], p[1] - center[1], p[2] - center[2] }, camera);
            var light = new[] { 0.3, 0.5, 0.8 };

            foreach (var face in _faces.Select(f => new { f.Color, Points = f.Corners.Select(view).ToArray() }).OrderBy(f => f.Points.Average(p => p[2])))
            {
                var p = face.Points;
                var n = Cross(Sub(p[1], p[0]), Sub(p[3], p[0]));
                var len = Math.Sqrt(n.Sum(x => x * x));
                var shade = len == 0 ? 0.6 : 0.35 + 0.65 * Math.Abs((n[0] * light[0] + n[1] * light[1] + n[2] * light[2]) / len);
                var color = Color.FromArgb((int)(face.Color.R * shade), (int)(face.Color.G * shade), (int)(face.Color.B * shade));
                var screen = p.Select(x => new PointF((float)(size.Width / 2 + camera.PanX + x[0] * scale), (float)(size.Height / 2 + camera.PanY - x[1] * scale))).ToArray();
                using (var brush = new SolidBrush(color))
                {
                    g.FillPolygon(brush, screen);
                }
                g.DrawPolygon(Pens.Black, screen);
            }

            if (ShowAxes)
            {
                var origin = new PointF(30, size.Height - 30);
                var axes = new[] { Color.Red, Color.Green, Color.Blue };
                for (int k = 0; k < 3; k++)
                {
                    var unit = new double[3];
                    unit[k] = 20;
                    var a = Rotate(unit, camera);
                    using (var pen = new Pen(axes[k], 2))
                    {
                        g.DrawLine(pen, origin, new PointF(origin.X + (float)a[0], origin.Y - (float)a[1]));
                    }
                }
            }
        }

        /// <summary>Rotates about z, then y, then x; the screen shows x to the right, y up and z towards the viewer.</summary>
        private static double[] Rotate(double[] p, CameraPosition camera)
        {
            p = Turn(p, 0, 1, camera.Rz);
            p = Turn(p, 2, 0, camera.Ry);
            return Turn(p, 1, 2, camera.Rx);
        }

        private static double[] Turn(double[] p, int a, int b, float degrees)
        {
            var r = degrees * Math.PI / 180;
            var q = (double[])p.Clone();
            q[a] = p[a] * Math.Cos(r) - p[b] * Math.Sin(r);
            q[b] = p[a] * Math.Sin(r) + p[b] * Math.Cos(r);
            return q;
        }

        private static double[] Sub(double[] a, double[] b) => new[] { a[0] - b[0], a[1] - b[1], a[2] - b[2] };

        private static double[] Cross(double[] a, double[] b) => new[] { a[1] * b[2] - a[2] * b[1], a[2] * b[0] - a[0] * b[2], a[0] * b[1] - a[1] * b[0] };

        private static ImageFormat FormatOf(string path)
        {
            switch (Path.GetExtension(path).ToLowerInvariant())
            {
                case ".bmp": return ImageFormat.Bmp;
                case ".jpg":
                case ".jpeg": return ImageFormat.Jpeg;
                case ".gif": return ImageFormat.Gif;
                default: return ImageFormat.Png;
            }
        }

        private class Quad
        {
            public double[][] Corners;
            public Color Color;
        }
    }
}
