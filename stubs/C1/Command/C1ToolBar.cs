// Stand-in for the ComponentOne C1Command toolbar (C1ToolBar) and context menu (C1ContextMenu):
// their command links shown as ToolStrip buttons and ContextMenuStrip items.
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1Command
{
    // A bar of command buttons; other controls put on it are docked beside the buttons.
    public class C1ToolBar : Control
    {
        readonly ToolStrip strip;

        public C1ToolBar()
        {
            strip = new ToolStrip { Dock = DockStyle.Fill, GripStyle = ToolStripGripStyle.Hidden };
            Controls.Add(strip);
            CommandLinks = new C1CommandLinks(strip, false);
        }

        public C1CommandLinks CommandLinks { get; }

        public C1CommandHolder CommandHolder { get; set; }

        public StringAlignment ButtonAlign { get; set; }

        public int ButtonWidth { get; set; }

        public int MinButtonSize { get; set; }

        public bool Movable { get; set; }

        public VisualStyle VisualStyleBase { get; set; }
    }

    // A menu of command links; it is itself a command and is given to a control with
    // C1CommandHolder.SetC1ContextMenu.
    public class C1ContextMenu : C1Command
    {
        internal readonly ContextMenuStrip Strip = new ContextMenuStrip();

        public C1ContextMenu()
        {
            CommandLinks = new C1CommandLinks(Strip, true);
        }

        public C1CommandLinks CommandLinks { get; }

        public bool HideNonRecentLinks { get; set; }

        public VisualStyle VisualStyleBase { get; set; }

        protected override void Dispose(bool disposing)
        {
            if (disposing) Strip.Dispose();
            base.Dispose(disposing);
        }
    }
}
