using System;
using System.ComponentModel;

namespace GARSARIX.Project
{
    /// <summary>
    /// Base of the model classes: raises PropertyChanged with the old and new value, and passes on a
    /// child's change under another name. The event is not serialized, so listeners subscribe again
    /// after loading.
    /// </summary>
    [Serializable]
    public abstract class NotifyPropertyChanged : INotifyPropertyChanged
    {
        [field: NonSerialized]
        public event PropertyChangedEventHandler PropertyChanged;

        protected void firePropertyChanged<T>(string propertyName, T oldValue, T newValue)
        {
            PropertyChanged?.Invoke(this, new GARSARIX.Contracts.PropertyChangedEventArgs<T>(propertyName, oldValue, newValue));
        }

        /// <summary>Sets the field and raises the change when the value differs.</summary>
        protected void setValue<T>(ref T field, T value, string propertyName)
        {
            if (Equals(field, value))
                return;
            T oldValue = field;
            field = value;
            firePropertyChanged(propertyName, oldValue, value);
        }

        /// <summary>
        /// Raises a child's change under propertyName. Args with a public Clone(string), such as
        /// GARSARIX.Contracts.PropertyChangedEventArgs&lt;T&gt;, keep their old and new values.
        /// </summary>
        protected void firePropertyChanged(string propertyName, PropertyChangedEventArgs args)
        {
            var clone = args.GetType().GetMethod("Clone", new[] { typeof(string) });
            PropertyChanged?.Invoke(this, clone == null ? new PropertyChangedEventArgs(propertyName)
                : (PropertyChangedEventArgs)clone.Invoke(args, new object[] { propertyName }));
        }
    }
}
