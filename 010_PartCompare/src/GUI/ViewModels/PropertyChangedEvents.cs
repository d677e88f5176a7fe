/*
 * Makes the type descriptor report a "<Property>Changed" event for each property that has none, so
 * bindings that only watch such events learn of changes through INotifyPropertyChanged. Descriptor
 * adds one ChangedEvent per property, and each ChangedEvent turns an EventHandler subscription
 * into a PropertyChanged handler filtered to its property. It keeps that wrapper, keyed by
 * component and handler, so a later removal unsubscribes the same wrapper. Like any
 * TypeDescriptionProvider, it affects only the types it is added to.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace PartCompare.GUI.ViewModels
{
    /// <summary>
    /// Gives every view model a "&lt;Property&gt;Changed" event per property, raised from PropertyChanged.
    /// Data bindings on Mono follow a source only through such events, not through
    /// INotifyPropertyChanged.
    /// </summary>
    internal sealed class PropertyChangedEventsProvider : TypeDescriptionProvider
    {
        /// <summary>
        /// Everything not overridden here (properties, attributes, converters) comes from the
        /// default reflection provider for object.
        /// </summary>
        public PropertyChangedEventsProvider() : base(TypeDescriptor.GetProvider(typeof(object)))
        {
        }

        public override ICustomTypeDescriptor GetTypeDescriptor(Type objectType, object instance)
        {
            // The requested type, not the instance's runtime type, becomes the ComponentType of
            // every event made for it.
            return new Descriptor(base.GetTypeDescriptor(objectType, instance), objectType);
        }

        private sealed class Descriptor : CustomTypeDescriptor
        {
            private readonly Type _type;

            public Descriptor(ICustomTypeDescriptor parent, Type type) : base(parent)
            {
                _type = type;
            }

            public override EventDescriptorCollection GetEvents() => AddChangedEvents(base.GetEvents());

            public override EventDescriptorCollection GetEvents(Attribute[] attributes) => AddChangedEvents(base.GetEvents(attributes));

            private EventDescriptorCollection AddChangedEvents(EventDescriptorCollection events)
            {
                var all = events.Cast<EventDescriptor>().ToList();
                // Properties that already declare a Changed event keep it; for example, a real
                // TextChanged event means no second TextChanged is added.
                var names = new HashSet<string>(all.Select(x => x.Name));

                foreach (PropertyDescriptor property in GetProperties())
                {
                    if (!names.Contains(property.Name + "Changed"))
                    {
                        all.Add(new ChangedEvent(_type, property.Name));
                    }
                }

                // The collection is marked read-only, so callers cannot add to or remove from it.
                return new EventDescriptorCollection(all.ToArray(), true);
            }
        }

        private sealed class ChangedEvent : EventDescriptor
        {
            private readonly Type _componentType;
            private readonly string _property;
            /// <summary>
            /// One descriptor can serve many components, so each wrapper is keyed by the component
            /// and the caller's delegate. The lock guards the map against adds and removes from
            /// different threads.
            /// </summary>
            private readonly Dictionary<Tuple<object, Delegate>, PropertyChangedEventHandler> _handlers = new Dictionary<Tuple<object, Delegate>, PropertyChangedEventHandler>();

            public ChangedEvent(Type componentType, string property) : base(property + "Changed", null)
            {
                _componentType = componentType;
                _property = property;
            }

            public override Type ComponentType => _componentType;

            /// <summary>
            /// Binders see the plain EventHandler signature, while the wrapper below listens with
            /// PropertyChangedEventHandler.
            /// </summary>
            public override Type EventType => typeof(EventHandler);

            public override bool IsMulticast => true;

            public override void AddEventHandler(object component, Delegate value)
            {
                // The component must implement INotifyPropertyChanged; otherwise the cast before
                // the subscription throws InvalidCastException.
                var handler = (EventHandler)value;
                PropertyChangedEventHandler changed = (s, e) =>
                {
                    // A null or empty PropertyName means every property changed, so every Changed
                    // event fires. PropertyChanged("Name") fires only NameChanged.
                    if (string.IsNullOrEmpty(e.PropertyName) || e.PropertyName == _property)
                    {
                        handler(s, EventArgs.Empty);
                    }
                };

                lock (_handlers)
                {
                    // Kept because the caller's EventHandler is not the delegate on
                    // PropertyChanged; only this wrapper can be removed from it.
                    _handlers[Tuple.Create(component, value)] = changed;
                }

                ((INotifyPropertyChanged)component).PropertyChanged += changed;
            }

            public override void RemoveEventHandler(object component, Delegate value)
            {
                PropertyChangedEventHandler changed;

                lock (_handlers)
                {
                    var key = Tuple.Create(component, value);
                    // A handler never added, or already removed, is ignored.
                    if (!_handlers.TryGetValue(key, out changed))
                    {
                        return;
                    }

                    _handlers.Remove(key);
                }

                ((INotifyPropertyChanged)component).PropertyChanged -= changed;
            }
        }
    }
}
