/*
 * Base class for view models: subclasses call NotifyChanged after storing a new value, and it
 * raises PropertyChanged for that property.
 */
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace PartCompare.GUI.ViewModels
{
    [TypeDescriptionProvider(typeof(PropertyChangedEventsProvider))]
    public class BaseViewModel : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Called with no argument, CallerMemberName fills in the name of the calling property.
        /// </summary>
        protected virtual void NotifyChanged([CallerMemberName] string prpName = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs( prpName));
        }


    }

}
