// Stands in for the CAD system's translators: SaveAs to a pdf writes a one-page PDF naming the document (and the
// active sheet of a draft), to an image format a blank image, to any other format a text listing of the content.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace SolidEdge.StandIn
{
    public static class Export
    {
        public static void Write(string path, Document document)
        {
            var lines = new List<string> { document.Name };
            if (document is DraftDocument draft)
            {
                lines.Add("Sheet: " + draft.ActiveSheet.Name);
            }
            lines.AddRange(document.Data.Models.Select(x => string.Format(CultureInfo.InvariantCulture, "{0}: {1:G6} m^3", x.Name, Shape.Volume(x.Boxes))));
            lines.AddRange(document.Data.Occurrences.Select(x => "Occurrence: " + x.Name));
            // Unlike Solid Edge's translators, which render or convert the model or drawing, a
            // .pdf gets only the text lines above, an image is a blank white 640 by 480 picture,
            // and any other extension gets that text listing rather than the named format.
            switch (Path.GetExtension(path).ToLowerInvariant())
            {
                case ".pdf":
                    Pdf(path, lines);
                    break;
                case ".jpg":
                case ".jpeg":
                case ".bmp":
                case ".png":
                case ".tif":
                case ".tiff":
                case ".gif":
                    Image(path, 640, 480);
                    break;
                default:
                    File.WriteAllLines(path, lines);
                    break;
            }
        }

        public static void Image(string path, int width, int height)
        {
            ImageFormat format;
            switch (Path.GetExtension(path).ToLowerInvariant())
            {
                case ".jpg":
                case ".jpeg": format = ImageFormat.Jpeg; break;
                case ".bmp": format = ImageFormat.Bmp; break;
                case ".tif":
                case ".tiff": format = ImageFormat.Tiff; break;
                case ".gif": format = ImageFormat.Gif; break;
                default: format = ImageFormat.Png; break;
            }
            using (var bitmap = new Bitmap(width, height))
            {
                using (var graphics = Graphics.FromImage(bitmap))
                {
                    graphics.Clear(Color.White);
                }
                bitmap.Save(path, format);
            }
        }

        public static void Pdf(string path, IEnumerable<string> lines)
        {
            var text = new StringBuilder("BT /F1 12 Tf 50 800 Td");
            foreach (var line in lines)
            {
                text.Append(" (").Append(line.Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)")).Append(") Tj 0 -16 Td");
            }
            text.Append(" ET");
            var objects = new[]
            {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Contents 4 0 R /Resources << /Font << /F1 5 0 R >> >> >>",
                $"<< /Length {Encoding.ASCII.GetByteCount(text.ToString())} >>\nstream\n{text}\nendstream",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>"
            };
            var pdf = new StringBuilder("%PDF-1.4\n");
            var offsets = new List<int>();
            for (int i = 0; i < objects.Length; i++)
            {
                offsets.Add(Encoding.ASCII.GetByteCount(pdf.ToString()));
                pdf.Append($"{i + 1} 0 obj\n{objects[i]}\nendobj\n");
            }
            int xref = Encoding.ASCII.GetByteCount(pdf.ToString());
            pdf.Append($"xref\n0 {objects.Length + 1}\n0000000000 65535 f \n");
            foreach (var offset in offsets)
            {
                pdf.Append(offset.ToString("D10")).Append(" 00000 n \n");
            }
            pdf.Append($"trailer\n<< /Size {objects.Length + 1} /Root 1 0 R >>\nstartxref\n{xref}\n%%EOF\n");
            File.WriteAllBytes(path, Encoding.ASCII.GetBytes(pdf.ToString()));
        }
    }
}
