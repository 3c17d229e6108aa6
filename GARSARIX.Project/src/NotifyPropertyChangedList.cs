/*
 * Wraps a private List and subscribes to each item's PropertyChanged as the item enters,
 * unsubscribing as it leaves. Every edit raises "Item", and every item change is passed on under
 * the item's position. The XML methods write and read the items in list order.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;
using System.Xml;
using GARSARIX.Contracts;
using SellaVia.Data;

namespace GARSARIX.Project
{
    /// <summary>
    /// A list that raises "Item" when items are added, removed or replaced, and passes on a change of
    /// item i as "[i]." + its name. Its XML is the items' XML one after another, with no element of
    /// its own: the owner wraps it.
    /// </summary>
    [Serializable]
    public class NotifyPropertyChangedList<T> : NotifyPropertyChanged, INotifyPropertyChangedList<T>
        where T : class, INotifyPropertyChanged, IDataXMLValues
    {
        private readonly List<T> items = new List<T>();

        public T this[int index]
        {
            get { return items[index]; }
            set
            {
                // The old item is unhooked before the new one is hooked, so the replaced item
                // stops reporting through this slot.
                Unhook(items[index]);
                items[index] = Hook(value);
                OnListChanged();
            }
        }

        public int Count => items.Count;

        public bool IsReadOnly => false;

        public void Add(T item)
        {
            items.Add(Hook(item));
            OnListChanged();
        }

        public void AddRange(IEnumerable<T> items)
        {
            // Every item is hooked before any is added, and "Item" is raised once for the whole
            // range, even when it is empty.
            this.items.AddRange(items.Select(Hook).ToList());
            OnListChanged();
        }

        public void Insert(int index, T item)
        {
            items.Insert(index, Hook(item));
            OnListChanged();
        }

        public bool Remove(T item)
        {
            if (!items.Remove(item))
                return false;
            Unhook(item);
            OnListChanged();
            return true;
        }

        public void RemoveAt(int index)
        {
            Remove(items[index]);
        }

        public void RemoveRange(IEnumerable<T> items)
        {
            // The snapshot lets this list be passed as its own argument without being changed
            // while it is enumerated. "Item" is raised once for each item actually removed.
            foreach (T item in items.ToList())
                Remove(item);
        }

        public void Clear()
        {
            items.ForEach(Unhook);
            items.Clear();
            OnListChanged();
        }

        public bool Contains(T item) => items.Contains(item);

        public int IndexOf(T item) => items.IndexOf(item);

        public void CopyTo(T[] array, int arrayIndex) => items.CopyTo(array, arrayIndex);

        public IEnumerator<T> GetEnumerator() => items.GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();

        public string GetXMLValues()
        {
            return string.Concat(items.Select(item => item.GetXMLValues()));
        }

        /// <summary>Hands the i-th child element of the node to the i-th item.</summary>
        public void SetXMLValues(XmlNode xmlNode)
        {
            // Only items already in the list are filled: extra child nodes or extra items are left
            // alone, and a null node does nothing. ChildNodes counts every child node, not only
            // elements.
            for (int i = 0; xmlNode != null && i < Math.Min(items.Count, xmlNode.ChildNodes.Count); i++)
                items[i].SetXMLValues(xmlNode.ChildNodes[i]);
        }

        private T Hook(T item)
        {
            // Null items are stored but never subscribed, and Unhook skips them the same way.
            if (item != null)
                item.PropertyChanged += OnItemChanged;
            return item;
        }

        private void Unhook(T item)
        {
            if (item != null)
                item.PropertyChanged -= OnItemChanged;
        }

        [OnDeserialized]
        private void OnDeserialized(StreamingContext context)
        {
            // Items deriving from NotifyPropertyChanged come back with no listeners, since its
            // event is not serialized, so each item is hooked again here.
            items.ForEach(item => Hook(item));
        }

        private void OnListChanged()
        {
            // Plain PropertyChangedEventArgs has no Clone(string), so "Item" carries no old or new
            // values.
            firePropertyChanged("Item", new PropertyChangedEventArgs("Item"));
        }

        private void OnItemChanged(object sender, PropertyChangedEventArgs e)
        {
            // The position is looked up when the change happens, so it follows inserts and
            // removals. For example, item 2 raising "Name" reaches listeners as "[2].Name", with
            // its old and new values kept by the clone.
            firePropertyChanged("[" + items.IndexOf((T)sender) + "]." + e.PropertyName, e);
        }
    }
}
