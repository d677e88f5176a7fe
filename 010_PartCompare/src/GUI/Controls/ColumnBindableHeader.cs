/*
 * Makes a list view column header, which is no Control, data-bindable through IBindableComponent,
 * with bindings made on first use and a BindingContext taken from the list view's form.
 */
using System.ComponentModel;
using System.Windows.Forms;

namespace PartCompare.Controls
{
    /// <summary>
    /// List view column header whose properties (e.g. Text) can be data bound.
    /// </summary>
    public class ColumnBindableHeader : ColumnHeader, IBindableComponent
    {
        private ControlBindingsCollection _dataBindings;
        private BindingContext _bindingContext;

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public ControlBindingsCollection DataBindings => _dataBindings ?? (_dataBindings = new ControlBindingsCollection(this));

        [Browsable(false)]
        public BindingContext BindingContext
        {
            // Cached on first read: a header read before its list view sits in a form keeps a new
            // context of its own, apart from the form's.
            get => _bindingContext ?? (_bindingContext = ListView?.FindForm()?.BindingContext ?? new BindingContext());
            set => _bindingContext = value;
        }
    }
}
