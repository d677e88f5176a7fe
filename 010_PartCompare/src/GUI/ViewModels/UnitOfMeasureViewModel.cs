/*
 * Wraps one dictionary entry, taking its Key as Value and its string as Text; ToString returns
 * Text so list controls show the label.
 */
using System.Collections.Generic;

namespace PartCompare.GUI.ViewModels
{
    public class UnitOfMeasureViewModel<T>
    {
        public string Text { get; set; }

        public T Value { get; set; }

        public UnitOfMeasureViewModel(KeyValuePair<T, string> item)
        {
            Value = item.Key;
            Text = item.Value;
        }

        public override string ToString()
        {
            return Text;
        }
    }
}
