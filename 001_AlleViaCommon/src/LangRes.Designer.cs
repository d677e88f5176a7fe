using System;
using AlleVia.Common.Actions;

namespace AlleVia.Common
{
    [System.ComponentModel.ProvideProperty("LRSable", typeof(System.ComponentModel.IComponent))]
    [System.ComponentModel.Designer(typeof(LangResPersisterDesigner), typeof(System.ComponentModel.Design.IDesigner))]
    [System.Drawing.ToolboxBitmap(typeof(LangRes), "application_form_edit.png")]
    [System.ComponentModel.ToolboxItem(true)]
    public class LangRes : System.ComponentModel.Component, System.ComponentModel.IExtenderProvider, System.ComponentModel.ISupportInitialize
    {        
        public LangRes()
        {
            InitializeComponent();
            _vals = new System.Collections.Generic.Dictionary<object, LRSOption>();
            _Namespace = "";
            _InitEnded = false;    
        }

        public LangRes(System.ComponentModel.IContainer container)
        {
            container.Add((System.ComponentModel.IComponent)this);
            InitializeComponent();
            _vals = new System.Collections.Generic.Dictionary<object, LRSOption>();
            _Namespace = "";
            _InitEnded = false;
        }

        private System.Collections.Generic.Dictionary<object, LRSOption> _vals;
        private System.Windows.Forms.Control _Parent;
        private string _Namespace;
        private string _ControlClass;
        private bool _InitEnded;
        /// <summary>
        /// Wywołaj EndInit w komponencie LRS.
        /// </summary>
        private bool _callInEndInit = true;

        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Dispose unmanaged and managed resources
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
                _vals.Clear();
                _Parent = null;
            }
            base.Dispose(disposing);
        }

        public bool CanExtend(object extendee)
        {
            ActionListProvider alp = findALP();
            if (alp != null && alp.GetAction(extendee as System.ComponentModel.IComponent) != null)
                return false;
            if (extendee is System.ComponentModel.IComponent)
            {
                return !(extendee is LangRes) && !(extendee is ActionListProvider);
            }
            return false;
        }

        private ActionListProvider findALP()
        {
            foreach (System.ComponentModel.IComponent c in Container.Components)
            {
                if (c is ActionListProvider)
                    return c as ActionListProvider;
            }
            return null;
        }

        public LRSOption IsLrsable(System.ComponentModel.IComponent c)
        {
            if (c == null)
                return LRSOption.Yes;
            if (!CanExtend(c))
                return LRSOption.No;
            return GetLRSable(c);
        }

        public void SetLRSable(System.ComponentModel.IComponent ctr, LRSOption val)
        {
            _vals[ctr] = val;
        }

        public LRSOption GetLRSable(System.ComponentModel.IComponent ctr)
        {
            if (!_vals.ContainsKey(ctr))
            {
                if (_InitEnded)
                    return LRSOption.Break;
                else
                {
                    if (ctr is System.Windows.Forms.ComboBox || ctr is System.Windows.Forms.TextBox)
                        return LRSOption.Break;
                    return LRSOption.Yes;
                }
            }
            else
                return _vals[ctr];
        }

        [System.ComponentModel.Browsable(false), System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)]
        public System.Windows.Forms.Control Parent
        {
            get { return _Parent; }
            set { _Parent = value; }
        }

        public string Namespace
        {
            get { return _Namespace; }
            set { _Namespace = value; }
        }

        [System.ComponentModel.DefaultValue(true)]
        public bool CallInEndInit
        {
            get { return _callInEndInit; }
            set { _callInEndInit = value; }
        }

        public string ControlClass
        {
            get { return _ControlClass; }
            set { _ControlClass = value; }
        }

        public void BeginInit()
        {
            //do nothing
        }

        public void EndInit()
        {
            if (Utils.IsInDesigner())
            {
                return;
            }
            _InitEnded = true;
            if (_callInEndInit) Singleton<LRS>.Instance.Load(this);
        }

        internal System.Collections.Generic.IEnumerable<System.ComponentModel.Component> GetAllComponents()
        {
            foreach (object o in _vals.Keys)
            {
                System.ComponentModel.Component cmp = o as System.ComponentModel.Component;
                System.Windows.Forms.Control ctr = o as System.Windows.Forms.Control;
                if (cmp != null && (ctr == null || (ctr.Parent == null && ctr != _Parent)))
                    yield return cmp;
            }
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
        }

        #endregion
    }

    internal class LangResPersisterDesigner : System.ComponentModel.Design.ComponentDesigner
    {
        public override void Initialize(System.ComponentModel.IComponent component)
        {
            base.Initialize(component);

            LangRes lrp = Component as LangRes;

            System.ComponentModel.Design.IDesignerHost host = GetService(typeof(System.ComponentModel.Design.IDesignerHost)) as System.ComponentModel.Design.IDesignerHost;

            System.Windows.Forms.Control control = host.RootComponent as System.Windows.Forms.Control;

            if (control == null)
            {
                throw new System.ApplicationException("A host must be a top-level control.");
            }

            string controlName = host.RootComponentClassName;

            if (controlName.Contains("."))
            {
                lrp.ControlClass = controlName.Substring(controlName.LastIndexOf('.') + 1);
                lrp.Namespace = controlName.Substring(0, controlName.LastIndexOf('.'));
            }
            else
                lrp.ControlClass = controlName;
            lrp.Parent = control;
        }
    }
}
