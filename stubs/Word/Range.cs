// Stands in for Word's Range, Find, Bookmarks and InlineShapes (Microsoft.Office.Interop.Word): a range is the list
// of body blocks, table rows or cells it covers in the Open XML document.
using System;
using System.Collections.Generic;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Reflection;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using W = DocumentFormat.OpenXml.Wordprocessing;

namespace Microsoft.Office.Interop.Word
{
    public class Range
    {
        private readonly Document _document;
        private List<OpenXmlElement> _blocks;

        internal Range(Document document, List<OpenXmlElement> blocks)
        {
            _document = document;
            _blocks = blocks;
        }

        private IEnumerable<W.Paragraph> Paragraphs => _blocks.SelectMany(b => b is W.Paragraph p ? new[] { p } : b.Descendants<W.Paragraph>());

        private IEnumerable<W.Run> Runs => _blocks.SelectMany(b => b.Descendants<W.Run>());

        /// <summary>Paragraphs end with a carriage return, as Word gives them.</summary>
        public string Text
        {
            // Each paragraph ends with \r only, so a table cell's text lacks the \r\a end-of-cell
            // mark that Word's Range.Text gives.
            get { return string.Concat(Paragraphs.Select(p => p.InnerText + "\r")); }
            set
            {
                var text = value ?? string.Empty;
                if (_blocks.Count == 1 && _blocks[0] is W.TableCell cell)
                {
                    SetCellText(cell, text);
                }
                else if (_blocks.Count == 1 && _blocks[0] is W.TableRow row)
                {
                    var cells = row.Elements<W.TableCell>().ToList();
                    for (int i = 0; i < cells.Count; i++)
                    {
                        SetCellText(cells[i], i == 0 ? text : string.Empty);
                    }
                }
                else if (_blocks.Any())
                {
                    // The blocks give way to one paragraph holding the text; bookmarks inside stay.
                    var paragraph = new W.Paragraph();
                    foreach (var mark in _blocks.SelectMany(b => b.Descendants().Where(x => x is W.BookmarkStart || x is W.BookmarkEnd)).ToList())
                    {
                        paragraph.Append(mark.CloneNode(true));
                    }
                    if (text.Length > 0)
                    {
                        paragraph.Append(NewRun(null, text));
                    }
                    _blocks[0].InsertBeforeSelf(paragraph);
                    _blocks.ForEach(b => b.Remove());
                    _blocks = new List<OpenXmlElement> { paragraph };
                }
            }
        }

        /// <summary>
        /// The getter gives 0 when the runs differ, where Word gives wdUndefined (9999999) for
        /// mixed bold.
        /// </summary>
        public int Bold
        {
            get { return Runs.Any() && Runs.All(r => r.RunProperties?.Bold != null && (r.RunProperties.Bold.Val == null || r.RunProperties.Bold.Val.Value)) ? -1 : 0; }
            set
            {
                foreach (var run in Runs)
                {
                    RunProperties(run).Bold = new W.Bold { Val = OnOffValue.FromBoolean(value != 0) };
                }
            }
        }

        /// <summary>
        /// Any highlight colour reads as wdYellow, and setting any value other than wdYellow
        /// removes the highlight, whereas Word keeps each of its highlight colours and gives
        /// wdUndefined for a mix.
        /// </summary>
        public WdColorIndex HighlightColorIndex
        {
            get { return Runs.Any(r => r.RunProperties?.Highlight != null) ? WdColorIndex.wdYellow : WdColorIndex.wdAuto; }
            set
            {
                foreach (var run in Runs)
                {
                    RunProperties(run).Highlight = value == WdColorIndex.wdYellow ? new W.Highlight { Val = W.HighlightColorValues.Yellow } : null;
                }
            }
        }

        public ParagraphFormat ParagraphFormat => new ParagraphFormat(Paragraphs.ToList());

        public Tables Tables => new Tables(_document, _blocks.SelectMany(b => b is W.Table t ? new[] { t } : b.Elements<W.Table>()).ToList());

        public Cells Cells => new Cells(_document, _blocks.SelectMany(b => b is W.TableCell c ? new[] { c } : b.Descendants<W.TableCell>()).ToList());

        public InlineShapes InlineShapes => new InlineShapes(_blocks.SelectMany(b => b.Descendants<W.Drawing>()).ToList());

        public Find Find => new Find(this);

        public void Delete(ref object Unit, ref object Count)
        {
            _blocks.ForEach(b => b.Remove());
            _blocks = new List<OpenXmlElement>();
        }

        /// <summary>Puts the clipboard's image in place of the range's content.</summary>
        public void Paste()
        {
            var image = ClipboardImage();
            if (image == null)
            {
                // Only an image can be pasted here and other clipboard content throws, while Word
                // pastes text and other formats as well.
                throw new InvalidOperationException("The clipboard holds no image.");
            }
            Text = string.Empty;
            var paragraph = Paragraphs.First();
            var imagePart = _document.MainPart.AddImagePart(ImagePartType.Png);
            using (var stream = new MemoryStream())
            {
                image.Save(stream, ImageFormat.Png);
                stream.Position = 0;
                imagePart.FeedData(stream);
            }
            var id = _document.Body.Descendants<W.Drawing>().Count() + 1;
            paragraph.Append(new W.Run(InlinePicture(_document.MainPart.GetIdOfPart(imagePart), id, image.Width * 9525L, image.Height * 9525L)));
        }

        /// <summary>
        /// Mono's X11 clipboard keeps an image set by this process but gives none back through
        /// Clipboard.GetImage, so the stored image is read from its clipboard store.
        /// </summary>
        private static System.Drawing.Image ClipboardImage()
        {
            var image = System.Windows.Forms.Clipboard.GetImage();
            if (image != null)
            {
                return image;
            }
            var store = typeof(System.Windows.Forms.Clipboard).Assembly.GetType("System.Windows.Forms.XplatUIX11")
                ?.GetField("Clipboard", BindingFlags.Static | BindingFlags.NonPublic)?.GetValue(null);
            return store?.GetType().GetField("image_source", BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public)?.GetValue(store) as System.Drawing.Image;
        }

        private static W.Drawing InlinePicture(string relationshipId, int id, long cx, long cy)
        {
            return new W.Drawing(
                "<w:drawing xmlns:w=\"http://schemas.openxmlformats.org/wordprocessingml/2006/main\">" +
                "<wp:inline distT=\"0\" distB=\"0\" distL=\"0\" distR=\"0\" xmlns:wp=\"http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing\">" +
                $"<wp:extent cx=\"{cx}\" cy=\"{cy}\"/><wp:docPr id=\"{id}\" name=\"Picture {id}\"/>" +
                "<a:graphic xmlns:a=\"http://schemas.openxmlformats.org/drawingml/2006/main\"><a:graphicData uri=\"http://schemas.openxmlformats.org/drawingml/2006/picture\">" +
                "<pic:pic xmlns:pic=\"http://schemas.openxmlformats.org/drawingml/2006/picture\">" +
                $"<pic:nvPicPr><pic:cNvPr id=\"{id}\" name=\"Picture {id}.png\"/><pic:cNvPicPr/></pic:nvPicPr>" +
                $"<pic:blipFill><a:blip r:embed=\"{relationshipId}\" xmlns:r=\"http://schemas.openxmlformats.org/officeDocument/2006/relationships\"/><a:stretch><a:fillRect/></a:stretch></pic:blipFill>" +
                $"<pic:spPr><a:xfrm><a:off x=\"0\" y=\"0\"/><a:ext cx=\"{cx}\" cy=\"{cy}\"/></a:xfrm><a:prstGeom prst=\"rect\"><a:avLst/></a:prstGeom></pic:spPr>" +
                "</pic:pic></a:graphicData></a:graphic></wp:inline></w:drawing>");
        }

        internal static W.RunProperties RunProperties(W.Run run)
        {
            return run.RunProperties ?? run.PrependChild(new W.RunProperties());
        }

        /// <summary>Runs keep the formatting of the first run the cell had; lines become breaks.</summary>
        internal static void SetCellText(W.TableCell cell, string text)
        {
            var paragraphs = cell.Elements<W.Paragraph>().ToList();
            var first = paragraphs.FirstOrDefault() ?? cell.AppendChild(new W.Paragraph());
            var format = cell.Descendants<W.Run>().FirstOrDefault()?.RunProperties;
            format = (W.RunProperties)format?.CloneNode(true);
            paragraphs.Skip(1).ToList().ForEach(p => p.Remove());
            first.Elements().Where(x => !(x is W.ParagraphProperties)).ToList().ForEach(x => x.Remove());
            first.Append(NewRun(format, text));
        }

        private static W.Run NewRun(W.RunProperties format, string text)
        {
            var run = new W.Run();
            if (format != null)
            {
                run.Append(format);
            }
            var lines = text.Replace("\r\n", "\n").Replace('\r', '\n').TrimEnd('\n').Split('\n');
            for (int i = 0; i < lines.Length; i++)
            {
                if (i > 0)
                {
                    run.Append(new W.Break());
                }
                run.Append(new W.Text(lines[i]) { Space = SpaceProcessingModeValues.Preserve });
            }
            return run;
        }

        internal IEnumerable<W.Paragraph> FindParagraphs => Paragraphs;
    }

    public class ParagraphFormat
    {
        private readonly List<W.Paragraph> _paragraphs;

        internal ParagraphFormat(List<W.Paragraph> paragraphs)
        {
            _paragraphs = paragraphs;
        }

        /// <summary>
        /// Only centre and left exist here: the getter reads the first paragraph and reports
        /// anything not centred as left, and the setter turns every non-centre value into left,
        /// while Word also has right and justified alignment and gives wdUndefined for mixed
        /// paragraphs.
        /// </summary>
        public WdParagraphAlignment Alignment
        {
            get { return _paragraphs.FirstOrDefault()?.ParagraphProperties?.Justification?.Val?.Value == W.JustificationValues.Center ? WdParagraphAlignment.wdAlignParagraphCenter : WdParagraphAlignment.wdAlignParagraphLeft; }
            set
            {
                foreach (var paragraph in _paragraphs)
                {
                    var properties = paragraph.ParagraphProperties ?? paragraph.PrependChild(new W.ParagraphProperties());
                    properties.Justification = new W.Justification { Val = value == WdParagraphAlignment.wdAlignParagraphCenter ? W.JustificationValues.Center : W.JustificationValues.Left };
                }
            }
        }
    }

    /// <summary>Text search and replacement within one paragraph at a time.</summary>
    public class Find
    {
        private readonly Range _range;

        internal Find(Range range)
        {
            _range = range;
        }

        /// <summary>
        /// Only FindText, MatchCase, MatchWholeWord, ReplaceWith and Replace are read; wildcards,
        /// direction, wrap and formatting are ignored, and the range is not moved to the match as
        /// Word moves it when text is found.
        /// </summary>
        public bool Execute(ref object FindText, ref object MatchCase, ref object MatchWholeWord, ref object MatchWildcards, ref object MatchSoundsLike,
            ref object MatchAllWordForms, ref object Forward, ref object Wrap, ref object Format, ref object ReplaceWith, ref object Replace,
            ref object MatchKashida, ref object MatchDiacritics, ref object MatchAlefHamza, ref object MatchControl)
        {
            var find = (string)FindText;
            var replaceWith = ReplaceWith as string ?? string.Empty;
            var comparison = true.Equals(MatchCase) ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            var wholeWord = true.Equals(MatchWholeWord);
            var replace = Replace is WdReplace mode ? mode : WdReplace.wdReplaceNone;
            var found = false;
            foreach (var paragraph in _range.FindParagraphs.ToList())
            {
                var texts = paragraph.Descendants<W.Text>().ToList();
                var full = string.Concat(texts.Select(t => t.Text));
                var matches = new List<int>();
                for (int at = full.IndexOf(find, comparison); at >= 0; at = full.IndexOf(find, at + find.Length, comparison))
                {
                    if (!wholeWord || (IsBoundary(full, at - 1) && IsBoundary(full, at + find.Length)))
                    {
                        matches.Add(at);
                    }
                }
                found |= matches.Any();
                if (replace == WdReplace.wdReplaceNone)
                {
                    continue;
                }
                if (replace == WdReplace.wdReplaceOne)
                {
                    matches = matches.Take(found ? 1 : 0).ToList();
                }
                // From the last match back, so earlier offsets stay valid.
                foreach (var at in Enumerable.Reverse(matches))
                {
                    ReplaceAt(texts, at, find.Length, replaceWith);
                }
                if (replace == WdReplace.wdReplaceOne && found)
                {
                    break;
                }
            }
            return found;
        }

        private static bool IsBoundary(string text, int index)
        {
            return index < 0 || index >= text.Length || !(char.IsLetterOrDigit(text[index]) || text[index] == '_');
        }

        private static void ReplaceAt(List<W.Text> texts, int at, int length, string replacement)
        {
            var offset = 0;
            foreach (var text in texts)
            {
                var value = text.Text;
                var start = Math.Max(at - offset, 0);
                var end = Math.Min(at + length - offset, value.Length);
                if (start < value.Length && end > start)
                {
                    // The replacement goes where the match begins; the rest of the match is cut.
                    text.Text = value.Substring(0, start) + (at >= offset ? replacement : string.Empty) + value.Substring(end);
                    text.Space = SpaceProcessingModeValues.Preserve;
                }
                offset += value.Length;
            }
        }
    }

    public class Bookmarks : IEnumerable<Bookmark>
    {
        private readonly Document _document;

        internal Bookmarks(Document document)
        {
            _document = document;
        }

        public int Count => this.Count();

        /// <summary>
        /// Only _GoBack is left out, whereas Word hides every bookmark whose name begins with an
        /// underscore unless ShowHidden is set.
        /// </summary>
        public IEnumerator<Bookmark> GetEnumerator()
        {
            return _document.Body.Descendants<W.BookmarkStart>()
                .Where(x => x.Name != "_GoBack")
                .Select(x => new Bookmark(_document, x))
                .ToList()
                .GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>Start and End are positions of body blocks: the bookmark spans Start up to End.</summary>
    public class Bookmark
    {
        private readonly Document _document;
        private readonly W.BookmarkStart _start;

        internal Bookmark(Document document, W.BookmarkStart start)
        {
            _document = document;
            _start = start;
        }

        public string Name => _start.Name;

        public int Start => BlockIndex(_start);

        public int End
        {
            get
            {
                var end = _document.Body.Descendants<W.BookmarkEnd>().FirstOrDefault(x => x.Id == _start.Id.Value);
                return (end == null ? Start : BlockIndex(end)) + 1;
            }
        }

        public Range Range
        {
            get
            {
                object start = Start;
                object end = End;
                return _document.Range(ref start, ref end);
            }
        }

        private int BlockIndex(OpenXmlElement element)
        {
            var block = element;
            while (block.Parent != _document.Body)
            {
                block = block.Parent;
            }
            return _document.Body.ChildElements.ToList().IndexOf(block);
        }
    }

    public class InlineShapes
    {
        private readonly List<W.Drawing> _drawings;

        internal InlineShapes(List<W.Drawing> drawings)
        {
            _drawings = drawings;
        }

        public int Count => _drawings.Count;

        public InlineShape this[int index] => new InlineShape(_drawings[index - 1]);
    }

    /// <summary>A picture in the text; Width is in points and keeps the aspect ratio.</summary>
    public class InlineShape
    {
        private const float EmuPerPoint = 12700f;
        private readonly W.Drawing _drawing;

        internal InlineShape(W.Drawing drawing)
        {
            _drawing = drawing;
        }

        private IEnumerable<OpenXmlElement> Extents => _drawing.Descendants().Where(x => x.LocalName == "extent" || x.LocalName == "ext");

        public float Width
        {
            get { return long.Parse(Extents.First().GetAttribute("cx", string.Empty).Value) / EmuPerPoint; }
            set
            {
                var cx = long.Parse(Extents.First().GetAttribute("cx", string.Empty).Value);
                var cy = long.Parse(Extents.First().GetAttribute("cy", string.Empty).Value);
                var newCx = (long)(value * EmuPerPoint);
                var newCy = cx == 0 ? cy : cy * newCx / cx;
                foreach (var extent in Extents)
                {
                    extent.SetAttribute(new OpenXmlAttribute("cx", string.Empty, newCx.ToString()));
                    extent.SetAttribute(new OpenXmlAttribute("cy", string.Empty, newCy.ToString()));
                }
            }
        }
    }
}
