/*
 * Holds the fire-resistance settings of a load, a duration class and a multiside flag, and moves
 * them through binary serialization and an XML string. The setters raise change events only when a
 * value differs. The XML reader fills the fields from child elements of a FireLoad node and then
 * calls a virtual hook, so derived types can read further elements.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.Serialization;
using System.Text;
using System.Xml;
using GARSARIX.Contracts;
using SellaVia;
using SellaVia.Data;

namespace GARSARIX.Project
{
    [Serializable]
    internal class FireLoad : NotifyPropertyChanged, IFireLoad, ISerializable
    {
        #region member

        private FireDuration duration;
        private bool multiside;

        #endregion

        #region c'tor

        /// <summary>
        /// Multiside already holds false, so its setter returns early without an event. These are
        /// also the values SetXMLValues passes as fallbacks.
        /// </summary>
        public FireLoad()
        {
            Duration  = FireDuration.R30;
            Multiside = false;
        }

        protected FireLoad(SerializationInfo info, StreamingContext context)
        {
            // The keys are the property names from nameof, matching GetObjectData. Renaming either
            // property changes the key, and data stored under the old name no longer reads back.
            FireDuration duration_val = (FireDuration) info.GetValue(nameof(Duration), typeof(FireDuration));
            bool         multiside_val = (bool) info.GetValue(nameof(Multiside), typeof(bool));

            // Assigns through the setters rather than the fields, so a value that differs from the
            // field default raises a property-changed event during deserialization.
            Duration  = duration_val;
            Multiside = multiside_val;
        }

        #endregion

        #region interface IFireLoad

        public bool Multiside
        {
            get => multiside;
            set
            {
                // An equal value returns early, so no event fires. The old value is read before
                // the field changes, so the event carries both values.
                if (value == multiside) return;

                bool old_value = Multiside;
                bool new_value = value;

                multiside = new_value;

                this.firePropertyChanged(nameof(Multiside), old_value, new_value);
            }
        }

        public FireDuration Duration
        {
            get => duration;
            set
            {
                if (value == duration) return;

                FireDuration old_value = Duration;
                FireDuration new_value = value;

                duration = new_value;

                firePropertyChanged(nameof(Duration), old_value, new_value);
            }
        }

        #endregion

        #region interface ISerializable

        public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Records the runtime type, so a derived instance is rebuilt through its own
            // deserializing constructor.
            info.SetType(GetType());

            info.AddValue(nameof(Duration), duration);
            info.AddValue(nameof(Multiside), multiside);
        }

        #endregion

        #region interface IDataXMLValues

        public virtual string GetXMLValues()
        {
            StringBuilder strb = new StringBuilder();
            strb.Append("<FireLoad>");

            strb.Append(XML.ValueString(nameof(Duration), duration.ToString()));
            strb.Append(XML.ValueString(nameof(Multiside), multiside.ToString()));

            strb.Append("</FireLoad>");

            return strb.ToString();
        }

        public virtual void SetXMLValues(XmlNode xmlNode)
        {
            if (xmlNode == null) return;

            // A node with any other element name is ignored and leaves the current values
            // untouched. The accepted name matches the root element that GetXMLValues writes.
            if (xmlNode.Name != nameof(FireLoad)) return;

            // Writes the fields directly, so unlike the setters no change event is raised here.
            duration  = XML.ParseEnum(xmlNode.SelectSingleNode(nameof(Duration)), "value", FireDuration.R30);
            multiside = XML.GetAttributes(xmlNode.SelectSingleNode(nameof(Multiside)), "value", false);

            // Runs after the base fields are set, so overrides in derived types can read their own
            // extra child elements from the same node.
            xmlValues(xmlNode);
        }

        #endregion

        #region member function

        protected virtual string appendString()
        {
            return string.Empty;
        }

        protected virtual void xmlValues(XmlNode xmlNode)
        {
        }

        #endregion

        #region event handler

        /// <summary>
        /// Re-raises a change from another object as this object's own change, keeping the original
        /// property name.
        /// </summary>
        [DebuggerStepThrough]
        protected void OnPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            firePropertyChanged(e.PropertyName, e);
        }

        #endregion
    }
}
