/*
 * Provides an owner-drawn colour combo box: each ColorInfo item draws as a swatch beside its name.
 * Setting SelectedTag or SelectedValue selects the first item whose tag or colour matches. A value
 * with no match leaves the selection as it was and is kept in a field, which the getter returns
 * only while no ColorInfo is selected. Every selection change raises both SelectedTagChanged and
 * SelectedValueChanged, which binding follows by name.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace PartCompareForSolidEdge.Views
{
    /// <summary>
    /// Owner-drawn combo box of colours. Each item is a ColorInfo; SelectedTag is the Tag of the selected
    /// item (the legend binds it to a face style) and SelectedValue its colour (the background binds it).
    /// Until items are set from outside, it lists a few plain colours.
    /// </summary>
    public class ColorPicker : ComboBox
    {
        private object _selectedTag;
        private Color _selectedColor = Color.White;

        public ColorPicker()
        {
            DrawMode = DrawMode.OwnerDrawFixed;
            // DropDownList makes the box select-only, so the text shown always belongs to an item.
            DropDownStyle = ComboBoxStyle.DropDownList;

            Items.AddRange(new object[]
            {
                new ColorInfo("White", 1f, 1f, 1f, -1),
                new ColorInfo("Light Gray", 0.83f, 0.83f, 0.83f, -1),
                new ColorInfo("Gray", 0.5f, 0.5f, 0.5f, -1),
                new ColorInfo("Black", 0f, 0f, 0f, -1),
                new ColorInfo("Light Blue", 0.68f, 0.85f, 0.9f, -1),
                new ColorInfo("Light Yellow", 1f, 1f, 0.88f, -1)
            });
        }

        public event EventHandler SelectedTagChanged;

        /// <summary>
        /// This hides ListControl's event of the same name. Code that holds the picker as a
        /// ComboBox subscribes to the base event, not this one.
        /// </summary>
        public new event EventHandler SelectedValueChanged;

        [Bindable(true), Browsable(false)]
        public object SelectedTag
        {
            // The stored tag is returned only when nothing, or a non-ColorInfo item, is selected.
            get => SelectedItem is ColorInfo info ? info.Tag : _selectedTag;
            set
            {
                _selectedTag = value;
                // Equals copes with null and boxed values. The built-in items all carry a boxed
                // -1, so SelectedTag = -1 selects "White", the first of them.
                var item = Items.OfType<ColorInfo>().FirstOrDefault(x => Equals(x.Tag, value));

                if (item != null)
                {
                    SelectedItem = item;
                }
            }
        }

        [Bindable(true), Browsable(false)]
        public new Color SelectedValue
        {
            get => SelectedItem is ColorInfo info ? info.Color : _selectedColor;
            set
            {
                _selectedColor = value;
                // Compared by ARGB because Color equality also compares names: Color.White and
                // FromArgb(255, 255, 255) are unequal, but their ToArgb values match.
                var item = Items.OfType<ColorInfo>().FirstOrDefault(x => x.Color.ToArgb() == value.ToArgb());

                if (item != null)
                {
                    SelectedItem = item;
                }
            }
        }

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            // Both events fire after the base handling, so handlers read the new SelectedItem
            // through the getters.
            base.OnSelectedIndexChanged(e);
            SelectedTagChanged?.Invoke(this, e);
            SelectedValueChanged?.Invoke(this, e);
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            e.DrawBackground();

            // Index is -1 when the closed box is drawn with nothing selected; then only the
            // background and focus rectangle are drawn.
            if (e.Index >= 0 && Items[e.Index] is ColorInfo info)
            {
                // The swatch is 24 px wide, inset 2 px. Its height is 5 px less than the row
                // because DrawRectangle also paints one pixel past the given size: a 16 px row
                // gives an 11 px swatch outlined from y+2 to y+13.
                var swatch = new Rectangle(e.Bounds.Left + 2, e.Bounds.Top + 2, 24, e.Bounds.Height - 5);

                using (var brush = new SolidBrush(info.Color))
                {
                    e.Graphics.FillRectangle(brush, swatch);
                }

                e.Graphics.DrawRectangle(Pens.Black, swatch);
                TextRenderer.DrawText(e.Graphics, info.Text, e.Font, new Point(swatch.Right + 4, e.Bounds.Top + 1), e.ForeColor);
            }

            e.DrawFocusRectangle();
            base.OnDrawItem(e);
        }

        /// <summary>
        /// A colour entry: display text, colour (components 0..1) and a caller's tag.
        /// </summary>
        public class ColorInfo
        {
            public ColorInfo(string text, float red, float green, float blue, object tag)
            {
                Text = text;
                // Components are scaled to 0..255 and truncated, with full alpha: 0.83 gives 211
                // and 0.68 gives 173. A component above 1 gives more than 255, which FromArgb
                // rejects with ArgumentException.
                Color = Color.FromArgb((int)(red * 255), (int)(green * 255), (int)(blue * 255));
                Tag = tag;
            }

            public string Text { get; set; }

            public Color Color { get; set; }

            public object Tag { get; set; }

            public override string ToString() => Text;
        }
    }
}
