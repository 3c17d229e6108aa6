/*
 * Keeps an ordered list of design loads for one position, where the first entry flagged active
 * counts as the current load case. A new instance starts with two loads: an active one with 1.0 kN
 * in Nd and Vy, and an inactive fire load. Change events from the list are re-raised with a
 * Pointloads prefix by a handler that the Pointloads setter moves from the old list to the new
 * one. The list travels through binary serialization as one value and through XML as a Pointloads
 * element, and equality compares those XML strings.
 */
using System;
using System.Diagnostics;
using System.Linq;
using System.Runtime.Serialization;
using System.Text;
using System.Xml;
using GARSARIX.Contracts;
using SellaVia.Data;
using SellaVia.Measurement;

namespace GARSARIX.Project
{
    [Serializable]
    public class PositionLoads : NotifyPropertyChanged, IPositionLoads, ISerializable
    {
        #region member

        private INotifyPropertyChangedList<IDesignLoad> m_pointloads = null;

        #endregion

        #region c'tor

        /// <summary>
        /// With this order, ActiveLoadCase is 1 and ActiveLoad is the first entry until the flags
        /// change.
        /// </summary>
        public PositionLoads()
        {
            Pointloads = new NotifyPropertyChangedList<IDesignLoad>();

            IDesignLoad pointload01 = new DesignLoad();
            pointload01.Nd[Pointload.kN] = 1.0;
            pointload01.Vy[Pointload.kN] = 1.0;
            pointload01.IsActiv          = true;

            Pointloads.Add(pointload01);

            IDesignLoad pointload02 = new DesignLoad();
            pointload02.Nd[Pointload.kN] = 0.0;
            pointload02.Vy[Pointload.kN] = 0.0;
            pointload02.IsActiv          = false;
            pointload02.Fireload         = new FireLoad();
            pointload02.Type             = ELoadType.FIRE;

            Pointloads.Add(pointload02);
        }

        protected PositionLoads(SerializationInfo info, StreamingContext context)
        {
            Pointloads = new NotifyPropertyChangedList<IDesignLoad>();

            // The key "Pointloads" must match the one GetObjectData writes. Assigning through the
            // setter attaches the change handler to the restored list.
            Pointloads = (INotifyPropertyChangedList<IDesignLoad>) info.GetValue("Pointloads",
                typeof(INotifyPropertyChangedList<IDesignLoad>));
        }

        #endregion

        #region properties

        public INotifyPropertyChangedList<IDesignLoad> Pointloads
        {
            [DebuggerStepThrough]
            get => m_pointloads;
            set
            {
                if (value == Pointloads) return;

                var old_value = Pointloads;
                var new_value = value;

                // The handler leaves the old list before the swap, so later changes in that list
                // stop raising events here. A null value simply leaves no list attached.
                if (Pointloads != null) Pointloads.PropertyChanged -= OnPointloadsChanged;

                m_pointloads = new_value;

                if (Pointloads != null) Pointloads.PropertyChanged += OnPointloadsChanged;

                firePropertyChanged(nameof(Pointloads), old_value, new_value);
            }
        }

        #endregion

        #region interface IPointLoads

        public void AddDesignLoad()
        {
            Pointloads.Add(new DesignLoad());
        }

        public IDesignLoad ActiveLoad
        {
            get
            {
                // Returns the first active entry. If no entry is active, the loop ends on the last
                // entry and returns it anyway, and an empty list gives null.
                IDesignLoad designLoad = null;

                for (int i = 0; i < m_pointloads.Count; i++)
                {
                    designLoad = m_pointloads[i];
                    if (designLoad.IsActiv) break;
                }

                return designLoad;
            }
        }

        public int ActiveLoadCase
        {
            get
            {
                // The case number is 1-based. With entries [inactive, active, active] it returns
                // 2, and it returns -1 when no entry is active or the list is empty.
                for (int i = 0; i < m_pointloads.Count; i++)
                {
                    if (m_pointloads[i].IsActiv) return i + 1;
                }

                return -1;
            }
        }

        #endregion

        #region interface ISerializable

        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.SetType(GetType());

            info.AddValue("Pointloads", Pointloads);
        }

        #endregion

        #region interface IDataXMLValues

        public string GetXMLValues()
        {
            StringBuilder strb = new StringBuilder();
            strb.Append("<Pointloads>");

            strb.Append(m_pointloads.GetXMLValues());
            strb.Append("</Pointloads>");

            return strb.ToString();
        }

        public void SetXMLValues(XmlNode xmlNode)
        {
            if (xmlNode == null) return;

            // The list is emptied before the lookup, so a node without a Pointloads child leaves
            // this object with no loads at all.
            m_pointloads.Clear();

            // Expects the parent of the Pointloads element, which is the element GetXMLValues
            // wraps around the list. Only the first matching element is read.
            var pointNodes = xmlNode.SelectNodes(nameof(Pointloads));
            if (pointNodes == null || pointNodes.Count == 0) return;

            xmlNode = pointNodes[0];
            IDesignLoad designLoad;
            // Each child element becomes one new DesignLoad in document order, so the restored
            // order, and with it ActiveLoadCase, follows the XML.
            for (int i = 0; i < xmlNode.ChildNodes.Count; i++)
            {
                designLoad = new DesignLoad();
                if (designLoad != null)
                {
                    designLoad.SetXMLValues(xmlNode.ChildNodes[i]);
                    m_pointloads.Add(designLoad);
                }
            }
        }

        #endregion

        #region interface IEquals

        public bool Equals(IPositionLoads obj)
        {
            // Two instances are equal when their XML strings match exactly, so the order of the
            // loads and every serialized value count. A null argument gives false.
            return ReferenceEquals(obj, null) == false &&
                   string.Equals(GetXMLValues(), obj.GetXMLValues());
        }

        #endregion

        #region event handler

        private void OnPointloadsChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            // The prefix joins with no separator, so an inner name Count is raised as
            // PointloadsCount.
            firePropertyChanged("Pointloads" + e.PropertyName, e);
        }

        #endregion    
    }
}
