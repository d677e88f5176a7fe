// Stand-in for the ComponentOne C1Command commands: C1Command (text, icon or image-list index,
// Enabled, Click), C1CommandLink (a command placed on a toolbar or menu), C1CommandHolder (the
// form's commands and their image list) and the link collection.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace C1.Win.C1Command
{
    public enum VisualStyle { Default, Office2013 }

    [Flags]
    public enum ButtonLookFlags { Default = 0, Text = 1, Image = 2, TextAndImage = 3 }

    public class ClickEventArgs : EventArgs
    {
    }

    public delegate void ClickEventHandler(object sender, ClickEventArgs e);

    public class C1Command : Component
    {
        public event ClickEventHandler Click;
        // Raised when anything a link shows changes.
        internal event EventHandler Changed;

        string text = "";
        Icon icon;
        int imageIndex = -1;
        bool enabled = true;

        public string Name { get; set; }

        public string Text
        {
            get { return text; }
            set { text = value; OnChanged(); }
        }

        public Icon Icon
        {
            get { return icon; }
            set { icon = value; OnChanged(); }
        }

        // Index into the command holder's image list, used when there is no icon.
        public int ImageIndex
        {
            get { return imageIndex; }
            set { imageIndex = value; OnChanged(); }
        }

        // A disabled command shows greyed and ignores clicks.
        public bool Enabled
        {
            get { return enabled; }
            set { enabled = value; OnChanged(); }
        }

        internal C1CommandHolder Holder { get; set; }

        internal Image Image
        {
            get
            {
                if (icon != null) return icon.ToBitmap();
                ImageList il = Holder?.ImageList;
                return il != null && imageIndex >= 0 && imageIndex < il.Images.Count ? il.Images[imageIndex] : null;
            }
        }

        internal void OnChanged() => Changed?.Invoke(this, EventArgs.Empty);

        internal void Invoke()
        {
            if (enabled) Click?.Invoke(this, new ClickEventArgs());
        }
    }

    // A command shown on a toolbar or in a menu; the owner gives it the item that shows it.
    public class C1CommandLink : Component
    {
        C1Command command;
        ButtonLookFlags buttonLook;
        int sortOrder;
        ToolStripItem item;
        bool inMenu;
        internal C1CommandLinks Owner;

        public C1Command Command
        {
            get { return command; }
            set
            {
                if (command != null) command.Changed -= CommandChanged;
                command = value;
                if (command != null) command.Changed += CommandChanged;
                UpdateItem();
            }
        }

        public ButtonLookFlags ButtonLook
        {
            get { return buttonLook; }
            set { buttonLook = value; UpdateItem(); }
        }

        // Place among the owner's links, lowest first.
        public int SortOrder
        {
            get { return sortOrder; }
            set { sortOrder = value; Owner?.Sort(); }
        }

        public string Text => command?.Text ?? "";

        void CommandChanged(object sender, EventArgs e) => UpdateItem();

        internal ToolStripItem Item(bool menu)
        {
            if (item == null)
            {
                inMenu = menu;
                item = menu ? (ToolStripItem)new ToolStripMenuItem() : new ToolStripButton();
                item.Click += (s, e) => command?.Invoke();
                UpdateItem();
            }
            return item;
        }

        void UpdateItem()
        {
            if (item == null) return;
            Image image = command?.Image;
            item.Text = Text;
            item.Image = image;
            item.Enabled = command?.Enabled ?? false;
            if (command?.Holder != null) item.ImageTransparentColor = command.Holder.ImageTransparentColor;
            ButtonLookFlags look = buttonLook;
            if (look == ButtonLookFlags.Default) look = inMenu ? ButtonLookFlags.TextAndImage : image != null ? ButtonLookFlags.Image : ButtonLookFlags.Text;
            item.DisplayStyle = look == ButtonLookFlags.Text ? ToolStripItemDisplayStyle.Text
                : look == ButtonLookFlags.Image ? ToolStripItemDisplayStyle.Image : ToolStripItemDisplayStyle.ImageAndText;
            item.ToolTipText = Text;
        }
    }

    // The links of a toolbar or menu, kept in SortOrder.
    public class C1CommandLinks : IEnumerable
    {
        readonly List<C1CommandLink> links = new List<C1CommandLink>();
        readonly ToolStrip strip;
        readonly bool menu;

        internal C1CommandLinks(ToolStrip strip, bool menu)
        {
            this.strip = strip;
            this.menu = menu;
        }

        public int Count => links.Count;

        public C1CommandLink this[int index] => links[index];

        public void Add(C1CommandLink link)
        {
            link.Owner = this;
            links.Add(link);
            Sort();
        }

        public void AddRange(C1CommandLink[] links)
        {
            foreach (C1CommandLink link in links) Add(link);
        }

        internal void Sort()
        {
            List<C1CommandLink> sorted = links.OrderBy(l => l.SortOrder).ToList();
            links.Clear();
            links.AddRange(sorted);
            strip.Items.Clear();
            foreach (C1CommandLink link in links) strip.Items.Add(link.Item(menu));
        }

        public IEnumerator GetEnumerator() => links.GetEnumerator();
    }

    public class C1CommandHolder : Component, ISupportInitialize
    {
        ImageList imageList;

        public C1CommandHolder()
        {
            Commands = new CommandCollection(this);
        }

        public CommandCollection Commands { get; }

        // Images of the commands that give an ImageIndex.
        public ImageList ImageList
        {
            get { return imageList; }
            set { imageList = value; Commands.Changed(); }
        }

        // Colour drawn transparent in the command images.
        public Color ImageTransparentColor { get; set; } = Color.Empty;

        public Form Owner { get; set; }

        public bool SmoothImages { get; set; } = true;

        // Gives the control the context menu, shown on a right click.
        public void SetC1ContextMenu(Control control, C1ContextMenu menu)
        {
            control.ContextMenuStrip = menu?.Strip;
        }

        void ISupportInitialize.BeginInit()
        {
        }

        // The image list may be filled after it was set, so the links are brought up to date.
        void ISupportInitialize.EndInit() => Commands.Changed();

        public class CommandCollection : IEnumerable
        {
            readonly C1CommandHolder holder;
            readonly List<C1Command> commands = new List<C1Command>();

            internal CommandCollection(C1CommandHolder holder)
            {
                this.holder = holder;
            }

            public void Add(C1Command command)
            {
                command.Holder = holder;
                commands.Add(command);
                command.OnChanged();
            }

            internal void Changed()
            {
                foreach (C1Command c in commands) c.OnChanged();
            }

            public IEnumerator GetEnumerator() => commands.GetEnumerator();
        }
    }
}
