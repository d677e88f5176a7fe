// Stand-in for the ComponentOne C1FlexGrid cell styles: named styles with back colour, fore colour
// and font, read from the style strings the form designers write, e.g.
//   Normal{Font:Microsoft Sans Serif, 8.25pt;}<TAB>Fixed{BackColor:Control;ForeColor:ControlText;}
// Entries other than BackColor, ForeColor and Font are accepted and left unused.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text;

namespace C1.Win.C1FlexGrid
{
    public class CellStyle
    {
        internal event EventHandler Changed;
        Color backColor = Color.Empty, foreColor = Color.Empty;
        Font font;

        internal CellStyle(string name)
        {
            Name = name;
        }

        public string Name { get; }

        public Color BackColor
        {
            get { return backColor; }
            set { backColor = value; Changed?.Invoke(this, EventArgs.Empty); }
        }

        public Color ForeColor
        {
            get { return foreColor; }
            set { foreColor = value; Changed?.Invoke(this, EventArgs.Empty); }
        }

        public Font Font
        {
            get { return font; }
            set { font = value; Changed?.Invoke(this, EventArgs.Empty); }
        }

        internal void Apply(IDictionary<string, string> entries)
        {
            string s;
            try
            {
                if (entries.TryGetValue("BackColor", out s)) backColor = (Color)new ColorConverter().ConvertFromInvariantString(s);
                if (entries.TryGetValue("ForeColor", out s)) foreColor = (Color)new ColorConverter().ConvertFromInvariantString(s);
                if (entries.TryGetValue("Font", out s)) font = (Font)new FontConverter().ConvertFromInvariantString(s);
            }
            catch (Exception)
            {
                // A colour or font this system does not know leaves the rest of the style as it is.
            }
        }
    }

    public class CellStyleCollection
    {
        internal event EventHandler Changed;
        readonly Dictionary<string, CellStyle> styles = new Dictionary<string, CellStyle>(StringComparer.OrdinalIgnoreCase);

        public CellStyleCollection(string styleInfo)
        {
            Parse(styleInfo);
        }

        // The style every cell uses unless its row has a style of its own.
        public CellStyle Normal => Add("Normal");

        // The named style, or Nothing when there is none.
        public CellStyle this[string name]
        {
            get
            {
                CellStyle cs;
                return styles.TryGetValue(name, out cs) ? cs : null;
            }
        }

        // Returns the named style, made empty when it did not exist yet.
        public CellStyle Add(string name)
        {
            CellStyle cs;
            if (!styles.TryGetValue(name, out cs))
            {
                cs = new CellStyle(name);
                cs.Changed += (s, e) => Changed?.Invoke(this, EventArgs.Empty);
                styles.Add(name, cs);
            }
            return cs;
        }

        internal void Parse(string styleInfo)
        {
            foreach (var block in InfoParser.Blocks(styleInfo))
                Add(block.Key).Apply(block.Value);
            Changed?.Invoke(this, EventArgs.Empty);
        }
    }

    // Reads the "key{name:value;name:value;}" blocks (tab or newline separated) of the grid's style
    // and column strings. Values may be quoted; a quoted value may hold ';'.
    internal static class InfoParser
    {
        internal static IEnumerable<KeyValuePair<string, Dictionary<string, string>>> Blocks(string info)
        {
            if (string.IsNullOrEmpty(info)) yield break;
            int i = 0;
            while (i < info.Length)
            {
                int open = info.IndexOf('{', i);
                if (open < 0) yield break;
                string key = info.Substring(i, open - i).Trim();
                var entries = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                var sb = new StringBuilder();
                bool quoted = false;
                string name = null;
                i = open + 1;
                for (; i < info.Length; i++)
                {
                    char c = info[i];
                    if (c == '"') { quoted = !quoted; continue; }
                    if (!quoted && c == ':' && name == null) { name = sb.ToString().Trim(); sb.Clear(); continue; }
                    if (!quoted && (c == ';' || c == '}'))
                    {
                        if (name != null) entries[name] = sb.ToString().Trim();
                        name = null;
                        sb.Clear();
                        if (c == '}') { i++; break; }
                        continue;
                    }
                    sb.Append(c);
                }
                yield return new KeyValuePair<string, Dictionary<string, string>>(key, entries);
            }
        }
    }
}
