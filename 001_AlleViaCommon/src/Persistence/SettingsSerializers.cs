/*
 * Turns controls into small XML nodes and back for the object settings manager. The generic base
 * creates the node named after T, lets each subclass append one text child per stored value
 * through Add, and on reading looks values up by child name with Get; a missing child gives null,
 * and each subclass then leaves that value of the control unchanged. Rectangles are stored as four
 * comma-separated integers and read back with the invariant culture; enum states are written with
 * ToString and read back with Enum.Parse.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using System.Xml;

namespace AlleVia.Common.Persistence
{
    /// <summary>
    /// Base of the control serializers: one "&lt;Type&gt;Setting" node holding a child node per
    /// stored property, e.g. &lt;FormSetting&gt;&lt;Bounds&gt;..&lt;/Bounds&gt;&lt;/FormSetting&gt;.
    /// </summary>
    public abstract class ControlSettingsSerializerBase<T> : ISettingsSerializer where T : Control
    {
        public XmlNode Serialize(object propertyValue)
        {
            XmlDocument doc = new XmlDocument();
            // Each call makes its own XmlDocument, so the returned node belongs to it and has to
            // be imported before being placed in another document.
            XmlElement node = doc.CreateElement(typeof(T).Name + "Setting");
            // The cast throws InvalidCastException when the value is not a T.
            Write(node, (T)propertyValue);
            return node;
        }

        public void Deserialize(XmlNode xmlNode, object objectToChange)
        {
            // A null node leaves the control unchanged.
            if (xmlNode == null) return;
            Read(xmlNode, (T)objectToChange);
        }

        protected abstract void Write(XmlElement node, T control);
        protected abstract void Read(XmlNode node, T control);

        protected static void Add(XmlElement node, string name, string value)
        {
            node.AppendChild(node.OwnerDocument.CreateElement(name)).InnerText = value;
        }

        protected static string Get(XmlNode node, string name)
        {
            XmlNode child = node[name];
            return child == null ? null : child.InnerText;
        }

        protected static string ToText(Rectangle r)
        {
            // Example: a rectangle at (10, 20) sized 800 by 600 becomes "10,20,800,600", the order
            // ToRectangle reads back.
            return string.Join(",", r.X, r.Y, r.Width, r.Height);
        }

        protected static Rectangle? ToRectangle(string s)
        {
            if (string.IsNullOrEmpty(s)) return null;
            string[] parts = s.Split(',');
            // Any count other than four parts gives null; a non-numeric part makes int.Parse throw
            // FormatException.
            if (parts.Length != 4) return null;
            int[] v = Array.ConvertAll(parts, p => int.Parse(p, CultureInfo.InvariantCulture));
            return new Rectangle(v[0], v[1], v[2], v[3]);
        }
    }

    /// <summary>
    /// Stores a form's window state and its normal bounds.
    /// </summary>
    public class FormSettingsSerializer : ControlSettingsSerializerBase<Form>
    {
        protected override void Write(XmlElement node, Form form)
        {
            // For a maximized or minimized form RestoreBounds is stored, so the saved size and
            // position are the ones of the normal window.
            Add(node, "Bounds", ToText(form.WindowState == FormWindowState.Normal ? form.Bounds : form.RestoreBounds));
            Add(node, "WindowState", form.WindowState.ToString());
        }

        protected override void Read(XmlNode node, Form form)
        {
            Rectangle? bounds = ToRectangle(Get(node, "Bounds"));
            if (bounds.HasValue)
            {
                // A manual start position keeps the form at the stored bounds instead of letting
                // the system place it.
                form.StartPosition = FormStartPosition.Manual;
                form.Bounds = bounds.Value;
            }
            // The state is applied after the bounds; a stored name that is not a FormWindowState
            // makes Enum.Parse throw.
            string state = Get(node, "WindowState");
            // A form is never restored minimized.
            if (state != null && state != FormWindowState.Minimized.ToString())
                form.WindowState = (FormWindowState)Enum.Parse(typeof(FormWindowState), state);
        }
    }

    /// <summary>
    /// Stores a control's text (the value of text boxes and combo boxes).
    /// </summary>
    public class ControlSettingsSerializer : ControlSettingsSerializerBase<Control>
    {
        protected override void Write(XmlElement node, Control control)
        {
            // The text is written even when empty, and Read then sets it, so an empty stored text
            // clears the control.
            Add(node, "Text", control.Text);
        }

        protected override void Read(XmlNode node, Control control)
        {
            string text = Get(node, "Text");
            if (text != null) control.Text = text;
        }
    }

    public class CheckBoxSettingsSerializer : ControlSettingsSerializerBase<CheckBox>
    {
        protected override void Write(XmlElement node, CheckBox control)
        {
            Add(node, "CheckState", control.CheckState.ToString());
        }

        protected override void Read(XmlNode node, CheckBox control)
        {
            string state = Get(node, "CheckState");
            // Enum.Parse reads back the names that CheckState.ToString wrote, such as Checked or
            // Indeterminate.
            if (state != null) control.CheckState = (CheckState)Enum.Parse(typeof(CheckState), state);
        }
    }

    public class RadioButtonSettingsSerializer : ControlSettingsSerializerBase<RadioButton>
    {
        protected override void Write(XmlElement node, RadioButton control)
        {
            Add(node, "Checked", control.Checked.ToString());
        }

        protected override void Read(XmlNode node, RadioButton control)
        {
            string value = Get(node, "Checked");
            // bool.Parse reads back the "True" or "False" written by bool.ToString; other text
            // throws FormatException.
            if (value != null) control.Checked = bool.Parse(value);
        }
    }
}
