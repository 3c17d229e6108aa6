/*
 * Extends the standard property change arguments with the old and new values as T. Their setters
 * are private, so the values are fixed at construction.
 */
using System;

using System.ComponentModel;

namespace GARSARIX.Contracts
{
    public class PropertyChangedEventArgs<T> : PropertyChangedEventArgs, ICloneable
    {
        public PropertyChangedEventArgs(String propertyName, T oldValue, T newValue)
            : base(propertyName)
        {
            this.OldValue = oldValue;
            this.NewValue = newValue;
        }

        public T OldValue { get; private set; }

        public T NewValue { get; private set; }

        /// <summary>
        /// Copies the name and both values, and a reference-type T is shared, not copied.
        /// </summary>
        object ICloneable.Clone()
        {
            return new PropertyChangedEventArgs<T>(this.PropertyName, this.OldValue, this.NewValue);
        }

        /// <summary>
        /// Reuses both values under another property name. Its return type is the base
        /// PropertyChangedEventArgs, so callers must cast the result to read OldValue and NewValue.
        /// </summary>
        public PropertyChangedEventArgs Clone(String propertyName)
        {
            return new PropertyChangedEventArgs<T>(propertyName, this.OldValue, this.NewValue);
        }
    }
}
