/*
 * Models one load combination: three forces (Nd, Vx, Vy) and three moments (Mx, My, Mz), each held
 * as a measurement property, plus an active flag, a load type and a fire load. Every setter moves
 * this object's change handler from the old child to the new one, so edits inside a child surface
 * as PropertyChanged on this load, and fire load edits get a "FireLoad" prefix. State is saved in
 * two ways that must stay in step: binary serialization through GetObjectData and the protected
 * constructor with matching keys, and an XML fragment inside a Load element with forces in kN and
 * moments in kNm. Subclasses can read extra XML children through xmlValues.
 */
using System;
using System.Linq;
using System.Text;
using System.Xml;
using System.Runtime.Serialization;
using SellaVia;
using SellaVia.Data;
using SellaVia.Measurement;
using GARSARIX.Contracts;

namespace GARSARIX.Project
{
    /// <summary>
    /// Representation of a load combination
    /// </summary>
    [Serializable]
    internal class DesignLoad : NotifyPropertyChanged, IDesignLoad, IDataXMLValues, ISerializable
    {
        #region members
        /// <summary>
        /// Component holders are replaced only through their setters, which keep this object
        /// subscribed to the current instance's PropertyChanged.
        /// </summary>
        private IMeasurementProperty<Pointload> m_nd = null;
        private IMeasurementProperty<Pointload> m_vx = null;
        private IMeasurementProperty<Pointload> m_vy = null;
        private IMeasurementProperty<PointMoment> m_mx = null;
        private IMeasurementProperty<PointMoment> m_my = null;
        private IMeasurementProperty<PointMoment> m_mz = null;
        /// <summary>
        /// Defaults to false, so a new load is inactive until IsActiv is set.
        /// </summary>
        private Boolean bActiv = false;
        /// <summary>
        /// Matches the STATIC default used by the constructor and by SetXMLValues when no Type is
        /// found.
        /// </summary>
        private ELoadType m_type = ELoadType.STATIC;
        private IFireLoad m_fireload = null;
        #endregion
        #region constructor
        /// <summary>
        /// Constructor, initializes an empty load
        /// </summary>
        public DesignLoad()
        {
            // Each component is created through its setter rather than the field, so the change
            // handler is attached at once and a change event is raised from null to the new
            // instance.
            this.Nd = new MeasurementProperty<Pointload>("Nd");
            this.Vx = new MeasurementProperty<Pointload>("Vx");
            this.Vy = new MeasurementProperty<Pointload>("Vy");
            this.Mx = new MeasurementProperty<PointMoment>("Mx");
            this.My = new MeasurementProperty<PointMoment>("My");
            this.Mz = new MeasurementProperty<PointMoment>("Mz");
            // The field already holds STATIC, so this setter returns early and raises no event; it
            // only states the starting type.
            this.Type = ELoadType.STATIC;
            // A fire load always exists after construction, because GetXMLValues and SetXMLValues
            // use it without a null check.
            this.Fireload = new FireLoad();
        }
        /// <summary>
        /// Constructor to deserialize this instance
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected DesignLoad(SerializationInfo info, StreamingContext context)
        {
            // Values are read under the same keys that GetObjectData writes; renaming a key on one
            // side alone breaks reading of saved data. Assigning through the setters also
            // subscribes to each restored child.
            this.Nd = (IMeasurementProperty<Pointload>)info.GetValue("Nd",
                                      typeof(IMeasurementProperty<Pointload>));
            this.Vx = (IMeasurementProperty<Pointload>)info.GetValue("Vx",
                                      typeof(IMeasurementProperty<Pointload>));
            this.Vy = (IMeasurementProperty<Pointload>)info.GetValue("Vy",
                                      typeof(IMeasurementProperty<Pointload>));
            this.Mx = (IMeasurementProperty<PointMoment>)info.GetValue("Mx",
                                      typeof(IMeasurementProperty<PointMoment>));
            this.My = (IMeasurementProperty<PointMoment>)info.GetValue("My",
                                      typeof(IMeasurementProperty<PointMoment>));
            this.Mz = (IMeasurementProperty<PointMoment>)info.GetValue("Mz",
                                      typeof(IMeasurementProperty<PointMoment>));
            // The stored flag goes through the setter, so a restored true raises a change event,
            // while a restored false matches the default and raises none.
            this.IsActiv = (Boolean)info.GetValue("IsActiv", typeof(Boolean));
            this.Type = (ELoadType)info.GetValue("Type", typeof(ELoadType));
            // The key is "FireLoad" while the property is Fireload; GetObjectData uses the same
            // key.
            this.Fireload = (IFireLoad)info.GetValue("FireLoad", typeof(IFireLoad));
        }
        #endregion
        #region properties
        /// <summary>
        /// Get and set on axial force
        /// </summary>
        public IMeasurementProperty<Pointload> Nd
        {
            get
            {
                return this.m_nd;
            }
            set
            {
                // This is a reference comparison on the interface, so assigning the same instance
                // again returns here, with no second subscription and no event.
                if (value == this.Nd)
                    return;
                IMeasurementProperty<Pointload> old = this.Nd;
                IMeasurementProperty<Pointload> value_ = value;
                // The old instance is unsubscribed before the field changes, so its later edits
                // are no longer forwarded as changes of this load.
                if (this.Nd != null)
                    this.Nd.PropertyChanged -= this.OnPropertyChanged;
                this.m_nd = value_;
                if (this.Nd != null)
                    this.Nd.PropertyChanged += OnPropertyChanged;
                // The old and new instances are both passed, so listeners see the replacement of
                // the holder itself, separate from value changes forwarded by OnPropertyChanged.
                this.firePropertyChanged("Nd", old, value_);
            }
        }
        /// <summary>
        /// Get and set on shear force X direction
        /// </summary>
        public IMeasurementProperty<Pointload> Vx
        {
            get
            {
                return this.m_vx;
            }
            set
            {
                // Same pattern as Nd: skip when the instance is unchanged, unhook the old holder,
                // store the new one, hook it, then raise "Vx".
                if (value == this.Vx)
                    return;
                IMeasurementProperty<Pointload> old = this.Vx;
                IMeasurementProperty<Pointload> value_ = value;
                if (this.Vx != null)
                    this.Vx.PropertyChanged -= this.OnPropertyChanged;
                this.m_vx = value_;
                if (this.Vx != null)
                    this.Vx.PropertyChanged += OnPropertyChanged;
                this.firePropertyChanged("Vx", old, value_);
            }
        }
        /// <summary>
        /// Get and set on shear force Y direction
        /// </summary>
        public IMeasurementProperty<Pointload> Vy
        {
            get
            {
                return this.m_vy;
            }
            set
            {
                // Same pattern as Nd, raising "Vy".
                if (value == this.Vy)
                    return;
                IMeasurementProperty<Pointload> old = this.Vy;
                IMeasurementProperty<Pointload> value_ = value;
                if (this.Vy != null)
                    this.Vy.PropertyChanged -= this.OnPropertyChanged;
                this.m_vy = value_;
                if (this.Vy != null)
                    this.Vy.PropertyChanged += OnPropertyChanged;
                this.firePropertyChanged("Vy", old, value_);
            }
        }
        /// <summary>
        /// Get and set on moment X direction
        /// </summary>
        public IMeasurementProperty<PointMoment> Mx
        {
            get
            {
                return this.m_mx;
            }
            set
            {
                // Same pattern as Nd, for a moment holder, raising "Mx".
                if (value == this.Mx)
                    return;
                IMeasurementProperty<PointMoment> old = this.Mx;
                IMeasurementProperty<PointMoment> value_ = value;
                if (this.Mx != null)
                    this.Mx.PropertyChanged -= this.OnPropertyChanged;
                this.m_mx = value_;
                if (this.Mx != null)
                    this.Mx.PropertyChanged += OnPropertyChanged;
                this.firePropertyChanged("Mx", old, value_);
            }
        }
        /// <summary>
        /// Get and set on moment Y direction
        /// </summary>
        public IMeasurementProperty<PointMoment> My
        {
            get
            {
                return this.m_my;
            }
            set
            {
                // Same pattern as Nd, raising "My".
                if (value == this.My)
                    return;
                IMeasurementProperty<PointMoment> old = this.My;
                IMeasurementProperty<PointMoment> value_ = value;
                if (this.My != null)
                    this.My.PropertyChanged -= this.OnPropertyChanged;
                this.m_my = value_;
                if (this.My != null)
                    this.My.PropertyChanged += OnPropertyChanged;
                this.firePropertyChanged("My", old, value_);
            }
        }
        /// <summary>
        /// Get and set on moment Z direction
        /// </summary>
        public IMeasurementProperty<PointMoment> Mz
        {
            get
            {
                return this.m_mz;
            }
            set
            {
                // Same pattern as Nd, raising "Mz".
                if (value == this.Mz)
                    return;
                IMeasurementProperty<PointMoment> old = this.Mz;
                IMeasurementProperty<PointMoment> value_ = value;
                if (this.Mz != null)
                    this.Mz.PropertyChanged -= this.OnPropertyChanged;
                this.m_mz = value_;
                if (this.Mz != null)
                    this.Mz.PropertyChanged += OnPropertyChanged;
                this.firePropertyChanged("Mz", old, value_);
            }
        }
        /// <summary>
        /// Get and set if the load combination is activated in the global loading
        /// </summary>
        public Boolean IsActiv
        {
            get
            {
                return this.bActiv;
            }
            set
            {
                // A value type with no child to subscribe to, so only the equality check and the
                // event are needed.
                if (value == this.IsActiv)
                    return;
                Boolean old = this.IsActiv;
                Boolean value_ = value;
                this.bActiv = value_;
                this.firePropertyChanged("IsActiv", old, value_);
            }
        }
        /// <summary>
        /// Gets and sets the ELoadType
        /// </summary>
        public ELoadType Type
        {
            get
            {
                return this.m_type;
            }
            set
            {
                // Changing the type alone does not create or clear the fire load; it only decides
                // whether the XML methods write or read it.
                if (value == this.Type)
                    return;
                ELoadType old = this.Type;
                ELoadType value_ = value;
                this.m_type = value_;
                this.firePropertyChanged("Type", old, value_);
            }
        }
        /// <summary>
        /// Gets and sets the <see cref="IFireLoad"/>
        /// </summary>
        public IFireLoad Fireload
        {
            get
            {
                return this.m_fireload;
            }
            set
            {
                if (value == this.Fireload)
                    return;
                IFireLoad old = this.Fireload;
                IFireLoad value_ = value;
                // Fire load changes go to OnFireLoadChanged, not OnPropertyChanged, so their names
                // get the "FireLoad" prefix.
                if (this.Fireload != null)
                    this.Fireload.PropertyChanged -= this.OnFireLoadChanged;
                this.m_fireload = value_;
                if (this.Fireload != null)
                    this.Fireload.PropertyChanged += OnFireLoadChanged;
                // The event is named "FireLoad", matching the serialization key, not the property
                // name Fireload.
                this.firePropertyChanged("FireLoad", old, value_);
            }
        }
        #endregion
        #region ISerializable implementation
        /// <summary>
        /// Implementation of <see cref="ISerializable"/> interface
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        public virtual void GetObjectData(SerializationInfo info,
                                          StreamingContext context)
        {
            // Setting the runtime type makes a subclass come back as itself, which needs that
            // subclass to have its own (SerializationInfo, StreamingContext) constructor.
            info.SetType(this.GetType());
            info.AddValue("Nd", this.Nd);
            info.AddValue("Vx", this.Vx);
            info.AddValue("Vy", this.Vy);
            info.AddValue("Mx", this.Mx);
            info.AddValue("My", this.My);
            info.AddValue("Mz", this.Mz);
            info.AddValue("IsActiv", this.IsActiv);
            info.AddValue("Type", this.Type);
            // The fire load is stored whatever the Type, unlike the XML path, which writes it only
            // for FIRE loads.
            info.AddValue("FireLoad", this.Fireload);
        }
        #endregion
        #region IDataXMLValues implementation
        public virtual String GetXMLValues()
        {
            StringBuilder sbValues = new StringBuilder();
            // The root name must stay "Load", because SetXMLValues ignores any node with another
            // name.
            sbValues.Append("<Load>");
            // Each component is read in a fixed unit (kN for forces, kNm for moments), so the XML
            // holds plain numbers and SetXMLValues writes them back in the same units.
            sbValues.Append(XML.ValueString("Nd", this.m_nd[Pointload.kN].ToString()));
            sbValues.Append(XML.ValueString("Vx", this.m_vx[Pointload.kN].ToString()));
            sbValues.Append(XML.ValueString("Vy", this.m_vy[Pointload.kN].ToString()));
            sbValues.Append(XML.ValueString("Mx", this.m_mx[PointMoment.kNm].ToString()));
            sbValues.Append(XML.ValueString("My", this.m_my[PointMoment.kNm].ToString()));
            sbValues.Append(XML.ValueString("Mz", this.m_mz[PointMoment.kNm].ToString()));
            sbValues.Append(XML.ValueString("IsActiv", this.bActiv.ToString()));
            sbValues.Append(XML.ValueString("Type", this.m_type.ToString()));
            // Fire data is nested only for FIRE loads; for example, a STATIC load with fire
            // settings loses them in an XML round trip.
            if (this.Type == ELoadType.FIRE)
                sbValues.Append(this.m_fireload.GetXMLValues());
            sbValues.Append("</Load>");
            return sbValues.ToString();
        }
        public virtual void SetXMLValues(XmlNode xmlNode)
        {
            // A null node or one not named Load leaves the whole object unchanged.
            if (xmlNode == null)
                return;
            if (xmlNode.Name != "Load")
                return;
            // Each child is found by the same name GetXMLValues wrote, and its value attribute is
            // read with 0.0 passed as the fallback.
            this.m_nd[Pointload.kN] = XML.GetAttributes(xmlNode.SelectSingleNode("Nd"), "value", 0.0);
            this.m_vx[Pointload.kN] = XML.GetAttributes(xmlNode.SelectSingleNode("Vx"), "value", 0.0);
            this.m_vy[Pointload.kN] = XML.GetAttributes(xmlNode.SelectSingleNode("Vy"), "value", 0.0);
            this.m_mx[PointMoment.kNm] = XML.GetAttributes(xmlNode.SelectSingleNode("Mx"), "value", 0.0);
            this.m_my[PointMoment.kNm] = XML.GetAttributes(xmlNode.SelectSingleNode("My"), "value", 0.0);
            this.m_mz[PointMoment.kNm] = XML.GetAttributes(xmlNode.SelectSingleNode("Mz"), "value", 0.0);
            // The flag and type are written to their fields directly, so the setters' change
            // events for IsActiv and Type are not raised here.
            this.bActiv = XML.GetAttributes(xmlNode.SelectSingleNode("IsActiv"), "value", false);
            // STATIC is passed as the fallback when the Type child is missing or cannot be parsed.
            this.m_type = XML.ParseEnum(xmlNode.SelectSingleNode("Type"), "value", ELoadType.STATIC);
            // This relies on the fire load made in the constructor or restored by deserialization,
            // because the field is used directly.
            if (this.m_type == ELoadType.FIRE)
                this.m_fireload.SetXMLValues(xmlNode.SelectSingleNode("FireLoad"));
            // Runs last, after all base values are set, so a subclass override can read its own
            // children knowing the base state is loaded.
            this.xmlValues(xmlNode);
        }
        #endregion
        #region protected overridables
        /// <summary>
        /// Virtual hook that returns an empty string by default.
        /// </summary>
        protected virtual String appendString()
        {
            return string.Empty;
        }
        /// <summary>
        /// Called by <see cref="SetXMLValues(XmlNode)"/> to set special child values
        /// </summary>
        protected virtual void xmlValues(XmlNode xmlNode)
        {
        }
        #endregion
        #region EventHandling
        /// <summary>
        /// Throws the PropertyChanged event
        /// </summary>
        /// <param name="sender">Sender of the event</param>
        /// <param name="e">Instance of <see cref="PropertyChangedEventArgs"/></param>
        protected void OnPropertyChanged(Object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            // The child's event args and property name are passed on unchanged, so listeners see
            // the inner name rather than Nd, Vx and the like.
            this.firePropertyChanged(e.PropertyName, e);
        }

        private void OnFireLoadChanged(Object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            // The prefix keeps fire load changes apart from component changes; for example, a fire
            // load property "X" is re-raised as "FireLoadX".
            this.firePropertyChanged("FireLoad" + e.PropertyName, e);
        }
        #endregion

    }
}
