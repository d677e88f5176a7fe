using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;

namespace AlleVia.Common.Actions
{
    /// <summary>
    /// A named user command (text, tool tip) that components of a form execute.
    /// </summary>
    [ToolboxItem(false)]
    public class Action : Component
    {
        public string Name { get; set; } = "";
        public string Text { get; set; } = "";
        public string ToolTipText { get; set; } = "";

        /// <summary>
        /// Whether LRS translates the action when no LangRes decides.
        /// </summary>
        [DefaultValue(true)]
        public bool LRSable { get; set; } = true;

        public event EventHandler Exec;

        public void OnExec(object sender, EventArgs e)
        {
            if (Exec != null) Exec(sender, e);
        }
    }

    /// <summary>
    /// Holds the actions of a form and which component executes which action.
    /// </summary>
    [ProvideProperty("Action", typeof(IComponent))]
    public class ActionListProvider : Component, IExtenderProvider
    {
        private readonly Collection<Action> _actions = new Collection<Action>();
        private readonly Dictionary<IComponent, Action> _bound = new Dictionary<IComponent, Action>();

        public ActionListProvider() { }

        public ActionListProvider(IContainer container)
        {
            container.Add(this);
        }

        public Collection<Action> Actions
        {
            get { return _actions; }
        }

        public bool CanExtend(object extendee)
        {
            return extendee is IComponent && !(extendee is Action) && !(extendee is ActionListProvider);
        }

        public Action GetAction(IComponent component)
        {
            Action a;
            return component != null && _bound.TryGetValue(component, out a) ? a : null;
        }

        public void SetAction(IComponent component, Action action)
        {
            if (action == null) _bound.Remove(component);
            else _bound[component] = action;
        }
    }
}
