/*
 * Fills string properties of Windows Forms objects from a loaded LRSItem by reflection.
 * LoadProperties first sets the recipe's properties on the object itself with an empty prefix,
 * then walks tool strip items, menu items, grid columns or list view columns, prefixing each key
 * with the sub item's Name and LRS.DELIM so that all values come from the owner's single item. For
 * tool strip and menu items the LangRes decides per item whether the item, its children, both or
 * neither are loaded; without a LangRes all are. Only properties that already hold text are
 * replaced.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;
using System.Windows.Forms;

namespace AlleVia.Common
{
    /// <summary>
    /// Names the string properties that LRSReflect translates, besides a control's own Text.
    /// </summary>
    public class Recipe
    {
        /// <summary>
        /// On a Control the "Text" entry is skipped for the object itself but still applies to its
        /// sub items and columns.
        /// </summary>
        public static readonly Recipe DefaultRecipe = new Recipe("Text", "ToolTipText", "HeaderText");

        private readonly List<string> _properties;

        public Recipe(params string[] properties)
        {
            // The names are copied into a new list, so later changes to the caller's array leave
            // the recipe unchanged.
            _properties = new List<string>(properties);
        }

        public IList<string> Properties
        {
            get { return _properties; }
        }
    }

    /// <summary>
    /// Translates the properties a recipe names on an object and on the items it holds (tool
    /// strip and menu items, grid and list columns). The text of a control is done by LRS itself;
    /// a sub item's property is stored as "Name.Property" in the owner's LRSItem.
    /// </summary>
    public static class LRSReflect
    {
        public static void LoadProperties(object obj, LRSItem li, Recipe recipe, LangRes res)
        {
            // The recipe is not checked here and must not be null, since LoadOwnProperties
            // enumerates it.
            if (obj == null || li == null) return;
            LoadOwnProperties(obj, li, recipe, "");

            // Only one collection kind is walked, chosen by the first type that matches. List view
            // columns without a Name are skipped because their key would hold only the delimiter;
            // grid columns are not filtered.
            if (obj is ToolStrip)
                LoadToolStripItems((obj as ToolStrip).Items, li, recipe, res);
            else if (obj is Menu)
                LoadMenuItems((obj as Menu).MenuItems, li, recipe, res);
            else if (obj is DataGridView)
                foreach (DataGridViewColumn col in (obj as DataGridView).Columns)
                    LoadOwnProperties(col, li, recipe, col.Name + LRS.DELIM);
            else if (obj is ListView)
                foreach (ColumnHeader col in (obj as ListView).Columns)
                    if (!string.IsNullOrEmpty(col.Name)) LoadOwnProperties(col, li, recipe, col.Name + LRS.DELIM);
        }

        private static void LoadToolStripItems(ToolStripItemCollection items, LRSItem li, Recipe recipe, LangRes res)
        {
            foreach (ToolStripItem item in items)
            {
                // Break skips the item and its sub items; Yes_Break loads the item but not its
                // drop-down; No falls through and loads only the sub items. Example: a drop-down
                // marked No keeps its own text while its child items are still translated.
                LRSOption opt = res == null ? LRSOption.Yes : res.IsLrsable(item);
                if (opt == LRSOption.Break) continue;
                if (opt == LRSOption.Yes || opt == LRSOption.Yes_Break)
                {
                    LoadOwnProperties(item, li, recipe, item.Name + LRS.DELIM);
                    if (opt == LRSOption.Yes_Break) continue;
                }
                if (item is ToolStripDropDownItem)
                    LoadToolStripItems((item as ToolStripDropDownItem).DropDownItems, li, recipe, res);
            }
        }

        private static void LoadMenuItems(Menu.MenuItemCollection items, LRSItem li, Recipe recipe, LangRes res)
        {
            foreach (MenuItem item in items)
            {
                LRSOption opt = res == null ? LRSOption.Yes : res.IsLrsable(item);
                if (opt == LRSOption.Break) continue;
                if (opt == LRSOption.Yes || opt == LRSOption.Yes_Break)
                {
                    LoadOwnProperties(item, li, recipe, item.Name + LRS.DELIM);
                    if (opt == LRSOption.Yes_Break) continue;
                }
                // Recursion ends at menu items whose MenuItems collection is empty.
                LoadMenuItems(item.MenuItems, li, recipe, res);
            }
        }

        private static void LoadOwnProperties(object obj, LRSItem li, Recipe recipe, string prefix)
        {
            foreach (string name in recipe.Properties)
            {
                // A control's own Text is translated by LRS.LoadControl.
                if (prefix.Length == 0 && name == "Text" && obj is Control) continue;
                PropertyInfo pi = obj.GetType().GetProperty(name, BindingFlags.Public | BindingFlags.Instance);
                // Recipe names that are not public, readable and writable string instance
                // properties of this object are ignored.
                if (pi == null || pi.PropertyType != typeof(string) || !pi.CanRead || !pi.CanWrite) continue;
                string current = pi.GetValue(obj, null) as string;
                // Blank current values are left blank, so they never receive a translation.
                if (string.IsNullOrEmpty(current)) continue;
                string s = li.GetValue(prefix + name);
                // An empty or absent stored value leaves the property unchanged; otherwise "$N$"
                // becomes the platform newline and the text passes through the LRS singleton's
                // CheckStr before it is set.
                if (!string.IsNullOrEmpty(s))
                    pi.SetValue(obj, Singleton<LRS>.Instance.CheckStr(s.Replace("$N$", System.Environment.NewLine)), null);
            }
        }
    }
}
