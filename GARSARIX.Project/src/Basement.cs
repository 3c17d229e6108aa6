/*
 * Holds the concrete base data of a design and keeps listeners informed. Each setter stores only a
 * differing value and raises a change carrying the old and new values. Cnom and Thickness are
 * measurement objects whose own events OnPropertyChanged forwards. The same state travels two
 * ways: GetObjectData and the protected constructor write and read it for runtime serialization,
 * and GetXMLValues and SetXMLValues write and read it as XML text. Equals compares two instances
 * by that XML text.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Text;
using System.Xml;
using GARSARIX.Contracts;

using SellaVia;
using SellaVia.Data;
using SellaVia.Measurement;

namespace GARSARIX.Project
{
    /// <summary>
    /// Concrete base of the design: class, cover, thickness, reinforcement and cracking flags. Cnom
    /// and Thickness are measurement objects whose own change events are passed on to this
    /// instance's listeners once the constructors or the property setters have hooked them. Equality, saving and
    /// loading all work on the XML text form.
    /// </summary>
    [Serializable]
    class Basement : NotifyPropertyChanged, IBasement, System.Runtime.Serialization.ISerializable
    {
        /// <summary>
        /// Start values of a new instance. The deserializing constructor's setters compare against
        /// these, so a saved value equal to one of them raises no change.
        /// </summary>
        private string concrete = "C20/25";
        /// <summary>
        /// Both length objects are created in the public constructor or read back in the
        /// deserializing one. GetXMLValues and SetXMLValues use them through the Linear.mm indexer,
        /// so both must be non-null when those run.
        /// </summary>
        private IMeasurementProperty<Linear> cnom = null;
        private IMeasurementProperty<Linear> thickness = null;
        /// <summary>
        /// Both bar diameters start at 0 here, while SetXMLValues falls back to 1 for a missing
        /// Reinforcement element and to 0 for EdgeReinforcement.
        /// </summary>
        private int reinforcement = default(int);
        private int edgereinforcement = default(int);
        /// <summary>
        /// The flags start cracked and splitting-reinforced, with neither kind of supplementary
        /// reinforcement, and SetXMLValues uses the same values as its fallbacks.
        /// </summary>
        private bool isCracked = true;
        private bool isSplittingReinforced = true;
        private bool isSupplementaryReinforced = false;
        private bool isSupplementaryReinforcedShear = false;

        public Basement() 
        {
            cnom = new MeasurementProperty<Linear>("Cnom");
            thickness = new MeasurementProperty<Linear>("Thickness");

            // Start values are 30 mm cover and 300 mm thickness, the same fallbacks SetXMLValues
            // uses.
            cnom[Linear.mm] = 30;
            thickness[Linear.mm] = 300;

            // Hooked as the property setters hook them, but after the start values are set, so
            // later edits of Cnom and Thickness reach this instance's listeners.
            cnom.PropertyChanged += this.OnPropertyChanged;
            thickness.PropertyChanged += this.OnPropertyChanged;
        }

        /// <summary>
        /// Rebuilds an instance from the keys GetObjectData wrote, going through the property
        /// setters so the Cnom and Thickness objects read back get hooked. At this point cnom and
        /// thickness are still null from their initializers, so the setters skip the unhook step
        /// and only hook the new objects.
        /// </summary>
        protected Basement(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            this.Concrete = (string)info.GetValue("Concrete", typeof(string));
            this.Cnom = (IMeasurementProperty<Linear>)info.GetValue("Cnom", typeof(IMeasurementProperty<Linear>)); 
            this.Thickness = (IMeasurementProperty<Linear>)info.GetValue("Thickness", typeof(IMeasurementProperty<Linear>));
            this.Reinforcement = (int)info.GetValue("Reinforcement", typeof(int));
            this.EdgeReinforcement = (int)info.GetValue("EdgeReinforcement", typeof(int));
            this.IsCracked = (bool)info.GetValue("IsCracked", typeof(bool));
            this.IsSplittingReinforced = (bool)info.GetValue("IsSplittingReinforced", typeof(bool));
            this.IsSupplementaryReinforced = (bool)info.GetValue("IsSupplementaryReinforced", typeof(bool));
            this.IsSupplementaryReinforcedShear = (bool)info.GetValue("IsSupplementaryReinforcedShear", typeof(bool));
        }

        /// <summary>
        /// Concrete class
        /// </summary>
        public string Concrete
        {
            get => concrete; 
            set
            {
                // string.Equals is ordinal and case-sensitive, so "c20/25" counts as a change from
                // "C20/25", and a null value is compared without throwing.
                if (!string.Equals(Concrete, value))
                {
                    var o = Concrete;
                    var n = value;
                    this.concrete = n;
                    this.firePropertyChanged("Concrete", o, n);
                }
            }
        }

        /// <summary>
        /// Cnom, concrete cover
        /// </summary>
        public IMeasurementProperty<Linear> Cnom 
        {
            [DebuggerStepThrough]
            get => cnom;
            set
            {
                // Reference comparison: assigning the same measurement object does nothing, while
                // a different object holding the same length still replaces it and raises a
                // change.
                if (value != cnom)
                {
                    var o = cnom;
                    var n = value;

                    // The old object is unhooked first so it stops forwarding its events here;
                    // otherwise edits to a replaced object would still reach this instance's
                    // listeners.
                    if (this.Cnom is INotifyPropertyChanged changed)
                    {
                        changed.PropertyChanged -= this.OnPropertyChanged;
                    }

                    this.cnom = n;

                    // A null value is stored and left unhooked. The o and n passed on give
                    // listeners the old and new objects, not their lengths.
                    if (this.Cnom is INotifyPropertyChanged changed1)
                    {
                        changed1.PropertyChanged += this.OnPropertyChanged;
                    }

                    this.firePropertyChanged("Cnom", o, n);
                }
            }
        }

        /// <summary>
        /// Concrete thickness
        /// </summary>
        public IMeasurementProperty<Linear> Thickness 
        {
            [DebuggerStepThrough]
            get => thickness;
            set
            {
                // Same compare, unhook, store and hook order as the Cnom setter.
                if (value != thickness)
                {
                    var o = thickness;
                    var n = value;

                    if (this.Thickness is INotifyPropertyChanged changed)
                    {
                        changed.PropertyChanged -= this.OnPropertyChanged;
                    }

                    this.thickness = n;

                    if (this.Thickness is INotifyPropertyChanged changed1)
                    {
                        changed1.PropertyChanged += this.OnPropertyChanged;
                    }

                    this.firePropertyChanged("Thickness", o, n);
                }
            }
        }

        /// <summary>
        /// Reinforcement bar diameter (mm)
        /// </summary>
        public int Reinforcement
        {
            [DebuggerStepThrough]
            get => reinforcement;
            set
            {
                // No range check: 0 or a negative diameter is stored like any other value.
                if (value != reinforcement)
                {
                    var o = reinforcement;
                    var n = value;
                    this.reinforcement = n;
                    this.firePropertyChanged("Reinforcement", o, n);
                }
            }
        }

        /// <summary>
        /// Reinforcement bar diameter (mm)
        /// </summary>
        public int EdgeReinforcement
        {
            [DebuggerStepThrough]
            get => edgereinforcement;
            set
            {
                if (value != edgereinforcement)
                {
                    var o = edgereinforcement;
                    var n = value;
                    this.edgereinforcement = n;
                    this.firePropertyChanged("EdgeReinforcement", o, n);
                }
            }
        }

        /// <summary>
        /// Whether the concrete should be considered cracked or 
        /// not for direct tension loads
        /// </summary>
        public bool IsCracked
        {
            [DebuggerStepThrough]
            get => isCracked;
            set
            {
                if (value != isCracked)
                {
                    var o = isCracked;
                    var n = value;
                    this.isCracked = n;
                    this.firePropertyChanged("IsCracked", o, n);
                }
            }
        }

        /// <summary>
        /// Whether the splitting is reinforced or not
        /// </summary>
        public bool IsSplittingReinforced
        {
            [DebuggerStepThrough]
            get => isSplittingReinforced;
            set
            {
                if (value != isSplittingReinforced)
                {
                    var o = isSplittingReinforced;
                    var n = value;
                    this.isSplittingReinforced = n;
                    this.firePropertyChanged("IsSplittingReinforced", o, n);
                }
            }
        }

        /// <summary>
        /// Whether the general supplementary reinforcement is supplied or not
        /// </summary>
        public bool IsSupplementaryReinforced
        {
            [DebuggerStepThrough]
            get => isSupplementaryReinforced;
            set
            {
                if (value != isSupplementaryReinforced)
                {
                    var o = isSupplementaryReinforced;
                    var n = value;
                    this.isSupplementaryReinforced = n;
                    this.firePropertyChanged("IsSupplementaryReinforced", o, n);
                }
            }
        }

        /// <summary>
        /// Whether the shear supplementary reinforcement is suplied
        /// </summary>
        public bool IsSupplementaryReinforcedShear
        {
            [DebuggerStepThrough]
            get => isSupplementaryReinforcedShear;
            set
            {
                if (value != isSupplementaryReinforcedShear)
                {
                    var o = isSupplementaryReinforcedShear;
                    var n = value;
                    this.isSupplementaryReinforcedShear = n;
                    this.firePropertyChanged("IsSupplementaryReinforcedShear", o, n);
                }
            }
        }

        /// <summary>
        /// The keys here must match the ones the protected constructor reads. SetType records this
        /// instance's own runtime type for the deserializer.
        /// </summary>
        public void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            info.SetType(this.GetType());
            info.AddValue("Concrete", this.Concrete);
            info.AddValue("Cnom", this.Cnom);
            info.AddValue("Thickness", this.Thickness);
            info.AddValue("Reinforcement", this.Reinforcement);
            info.AddValue("EdgeReinforcement", this.EdgeReinforcement);
            info.AddValue("IsCracked", this.IsCracked);
            info.AddValue("IsSplittingReinforced", this.IsSplittingReinforced);
            info.AddValue("IsSupplementaryReinforced", this.IsSupplementaryReinforced);
            info.AddValue("IsSupplementaryReinforcedShear", this.IsSupplementaryReinforcedShear);
        }

        /// <summary>
        /// Builds the XML text by hand in a fixed order, one element per value through
        /// SellaVia.XML.ValueString. The names match the elements SetXMLValues selects, and Equals
        /// compares this text.
        /// </summary>
        public string GetXMLValues()
        {
            StringBuilder str = new StringBuilder();
            str.Append("<Basement>");

            str.Append(SellaVia.XML.ValueString("Concrete", this.concrete));
            // Lengths keep at most two decimals: 30.004 mm gives "30" and 30.456 mm gives "30.46",
            // so finer differences are lost on save and ignored by Equals.
            str.Append(SellaVia.XML.ValueString("Cnom", this.cnom[Linear.mm].ToString("0.##")));
            str.Append(SellaVia.XML.ValueString("Thickness", this.thickness[Linear.mm].ToString("0.##")));
            str.Append(SellaVia.XML.ValueString("Reinforcement", this.reinforcement.ToString()));
            str.Append(SellaVia.XML.ValueString("EdgeReinforcement", this.edgereinforcement.ToString()));
            // bool.ToString writes "True" or "False".
            str.Append(SellaVia.XML.ValueString("IsCracked", this.isCracked.ToString()));
            str.Append(SellaVia.XML.ValueString("IsSplittingReinforced", this.isSplittingReinforced.ToString()));
            str.Append(SellaVia.XML.ValueString("IsSupplementaryReinforced", this.isSupplementaryReinforced.ToString()));
            str.Append(SellaVia.XML.ValueString("IsSupplementaryReinforcedShear", this.isSupplementaryReinforcedShear.ToString()));
            str.Append("</Basement>");
            return str.ToString();
        }

        /// <summary>
        /// Expects the parent of the Basement element, not the element itself. A null node or a
        /// missing Basement child leaves every value unchanged. A missing child element falls back
        /// to the value given in its call. Fields are assigned directly, so loading raises no
        /// change notifications, except those Cnom and Thickness pass on for a changed length.
        /// </summary>
        public void SetXMLValues(XmlNode xmlNode)
        {
            if (xmlNode == null)
                return;


            // Replaces the parent with its Basement child. If there are several such children,
            // SelectSingleNode takes the first.
            xmlNode = xmlNode.SelectSingleNode("Basement");
            if (xmlNode == null)
                return;

            // The fallback matches the field's start value.
            this.concrete = XML.GetAttributes(xmlNode.SelectSingleNode("Concrete"), "value", "C20/25");
            this.cnom[Linear.mm] = XML.GetAttributes<double>(xmlNode.SelectSingleNode("Cnom"), "value", 30);
            this.thickness[Linear.mm] = XML.GetAttributes<double>(xmlNode.SelectSingleNode("Thickness"), "value", 300);
            this.reinforcement = XML.GetAttributes<int>(xmlNode.SelectSingleNode("Reinforcement"), "value", 1);
            this.edgereinforcement = XML.GetAttributes<int>(xmlNode.SelectSingleNode("EdgeReinforcement"), "value", 0);
            this.isCracked = XML.GetAttributes<bool>(xmlNode.SelectSingleNode("IsCracked"), "value", true);
            this.isSplittingReinforced = XML.GetAttributes<bool>(xmlNode.SelectSingleNode("IsSplittingReinforced"), "value", true);
            this.isSupplementaryReinforced = XML.GetAttributes<bool>(xmlNode.SelectSingleNode("IsSupplementaryReinforced"), "value", false);
            this.isSupplementaryReinforcedShear = XML.GetAttributes<bool>(xmlNode.SelectSingleNode("IsSupplementaryReinforcedShear"), "value", false);
        }

        /// <summary>
        /// Equal when both sides produce the same XML text, so every saved value counts, but
        /// lengths only to two decimals. A null argument gives false, and the other object's own
        /// GetXMLValues decides its side of the compare.
        /// </summary>
        public bool Equals(IBasement obj)
        {
            return obj != null &&
                string.Equals(GetXMLValues(), obj.GetXMLValues());
        }


        /// <summary>
        /// Shared handler for Cnom and Thickness. It forwards the name and arguments the inner
        /// object raised unchanged, so listeners can tell the two apart only by that name.
        /// </summary>
        [DebuggerStepThrough]
        private void OnPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            this.firePropertyChanged(e.PropertyName, e);
        }
    }
}
