/*
 * Holds the results of one calculation run: the Ned and Ved lists, several scalar values, two
 * points, fourteen failure-mode objects and a list of validation messages. The scalar and list
 * results sit behind RS properties that raise change events, and they are stored two ways, through
 * ISerializable and through hand-built XML text that Equals also compares. IsFailed and BetaMax
 * combine the failure modes, each with its own Relevant flag and Beta, into one verdict and one
 * highest Beta. Clear resets the results in place before a new run. The file also defines four of
 * the failure-mode classes.
 */
using GARSARIX.Contracts;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using System.Text;
using System.Collections;
using System.ComponentModel;
using SellaVia;
using SellaVia.Data;

namespace GARSARIX.Project
{
    /// <summary>
    /// Marked [Serializable] and implementing ISerializable, so the runtime writes through
    /// GetObjectData and reads through the protected (SerializationInfo, StreamingContext)
    /// constructor; both must use the same key names.
    /// </summary>
    [Serializable()]
    internal class Results : NotifyPropertyChanged, IResults, IDataXMLValues, ISerializable
    {
        /// <summary>
        /// Builds an empty result. NedList and the two points are set here, while VedList,
        /// VedxList, VedyList and the message list come from their field initializers. Every
        /// failure mode gets a fresh object so that IsFailed and BetaMax can read them straight
        /// away.
        /// </summary>
        public Results() : base()
        {
            this.NedList = new List<double>();
            this.RTFPt = new System.Windows.Point();
            this.RCFPt = new System.Windows.Point();

            this.STF = new SteelTensionFailure();
            this.POF = new PullOutFailure();
            this.CCF = new ConcreteConeFailure();
            this.SPF = new SplittingFailure();
            this.BOF = new BlowOutFailure();
            this.SSF = new SteelShearFailure();
            this.CEF = new ConcreteEdgeFailure();
            this.CPF = new ConcretePrayOutFailure();
            this.CTSSF = new CombinedTensionShearSteelFailure();
            this.CTSOF = new CombinedTensionShearOtherFailure();
            this.RTSF = new ReinforcementInTensionSteelFailure();
            this.RTAF = new ReinforcementInTensionAnchorageFailure();
            this.RSSF = new ReinforcementInShearSteelFailure();
            this.RSAF = new ReinforcementInShearAnchorageFailure();
        }

        /// <summary>
        /// Reading side of ISerializable. Field initializers run first, so VedList and the message
        /// list start as new lists before the stored ones replace them. Failure modes, messages and
        /// VedBoltMax are not in the stream, so VedBoltMax stays 0. The keys and casts must match
        /// GetObjectData exactly, because GetValue throws when a key is absent.
        /// </summary>
        protected Results(SerializationInfo info, StreamingContext context)
        {
            this.NedList = (List<double>)info.GetValue("NedList", typeof(List<double>));
            this.eNx = (double)info.GetValue("eNx", typeof(double));
            this.eNy = (double)info.GetValue("eNy", typeof(double));
            this.NedGroup = (double)info.GetValue("NedGroup", typeof(double));
            this.NedBoltMax = (double)info.GetValue("NedBoltMax", typeof(double));
            this.EpsilonB = (double)info.GetValue("EpsilonB", typeof(double));
            this.SigmaB = (double)info.GetValue("SigmaB", typeof(double));
            this.compX = (double)info.GetValue("compX", typeof(double));
            this.NedCon = (double)info.GetValue("NedCon", typeof(double));
            this.RTFPt = (System.Windows.Point)info.GetValue("RTFPt", typeof(System.Windows.Point));
            this.RCFPt = (System.Windows.Point)info.GetValue("RCFPt", typeof(System.Windows.Point));
            this.VedList = (List<double>)info.GetValue("VedList", typeof(List<double>));
            this.VedxList = (List<double>)info.GetValue("VedxList", typeof(List<double>));
            this.VedyList = (List<double>)info.GetValue("VedyList", typeof(List<double>));

            // Failure-mode objects are built new rather than read, so any Beta, Relevant flag or
            // Comment they held before serialization is gone.
            this.STF = new SteelTensionFailure();
            this.POF = new PullOutFailure();
            this.CCF = new ConcreteConeFailure();
            this.SPF = new SplittingFailure();
            this.BOF = new BlowOutFailure();
            this.SSF = new SteelShearFailure();
            this.CEF = new ConcreteEdgeFailure();
            this.CPF = new ConcretePrayOutFailure();
            this.CTSSF = new CombinedTensionShearSteelFailure();
            this.CTSOF = new CombinedTensionShearOtherFailure();
            this.RTSF = new ReinforcementInTensionSteelFailure();
            this.RTAF = new ReinforcementInTensionAnchorageFailure();
            this.RSSF = new ReinforcementInShearSteelFailure();
            this.RSAF = new ReinforcementInShearAnchorageFailure();
            this.PermittedMaxUtilisation = (double)info.GetValue("PermittedMaxUtilisation", typeof(double));
        }

        #region IResults Members

        /// <summary>
        /// Each RS property stores the new value and raises a change event with the old and new
        /// values, but only when they differ. For the list properties the comparison is by
        /// reference. Adding to the list returned by the getter raises nothing; only assigning a
        /// different list instance does.
        /// </summary>
        public List<double> RSNedList
        {
            get { return NedList; }
            set
            {
                if (NedList != value)
                {
                    List<double> oldVal = NedList;
                    List<double> value_ = value;
                    NedList = value_;
                    firePropertyChanged<IList<double>>("RSNedList", oldVal, value_);
                }
            }
        }

        public List<double> RSVedList
        {
            get { return VedList; }
            set
            {
                if (VedList != value)
                {
                    List<double> oldVal = VedList;
                    List<double> value_ = value;
                    VedList = value_;
                    firePropertyChanged<IList<double>>("RSVedList", oldVal, value_);
                }
            }
        }

        public List<double> RSVedxList
        {
            get { return VedxList; }
            set
            {
                if (VedxList != value)
                {
                    List<double> oldVal = VedxList;
                    List<double> value_ = value;
                    VedxList = value_;
                    firePropertyChanged<IList<double>>("RSVedxList", oldVal, value_);
                }
            }
        }

        public List<double> RSVedyList
        {
            get { return VedyList; }
            set
            {
                if (VedyList != value)
                {
                    List<double> oldVal = VedyList;
                    List<double> value_ = value;
                    VedyList = value_;
                    firePropertyChanged<IList<double>>("RSVedyList", oldVal, value_);
                }
            }
        }

        /// <summary>
        /// Doubles are compared with !=, so assigning the same number raises no event. NaN never
        /// equals itself, so assigning NaN always raises one.
        /// </summary>
        public double RSeNx
        {
            get { return eNx; }
            set
            {
                if (eNx != value)
                {
                    double oldVal = eNx;
                    double value_ = value;
                    eNx = value_;
                    firePropertyChanged("RSeNx", oldVal, value_);
                }
            }
        }

        public double RSeNy
        {
            get { return eNy; }
            set
            {
                if (eNy != value)
                {
                    double oldVal = eNy;
                    double value_ = value;
                    eNy = value_;
                    firePropertyChanged("RSeNy", oldVal, value_);
                }
            }
        }

        public double RSNedGroup
        {
            get { return NedGroup; }
            set
            {
                if (NedGroup != value)
                {
                    double oldVal = NedGroup;
                    double value_ = value;
                    NedGroup = value_;
                    firePropertyChanged("RSNedGroup", oldVal, value_);
                }
            }
        }

        public double RSNedBoltMax
        {
            get { return NedBoltMax; }
            set
            {
                if (NedBoltMax != value)
                {
                    double oldVal = NedBoltMax;
                    double value_ = value;
                    NedBoltMax = value_;
                    firePropertyChanged("RSNedBoltMax", oldVal, value_);
                }
            }
        }

        /// <summary>
        /// VedBoltMax is kept only in memory: neither GetObjectData nor the XML methods carry it,
        /// and Clear sets it back to 0.
        /// </summary>
        public double RSVedBoltMax
        {
            get { return VedBoltMax; }
            set
            {
                if (VedBoltMax != value)
                {
                    double oldVal = VedBoltMax;
                    double value_ = value;
                    VedBoltMax = value_;
                    firePropertyChanged("RSVedBoltMax", oldVal, value_);
                }
            }
        }

        public double RSEpsilonB
        {
            get { return EpsilonB; }
            set
            {
                if (EpsilonB != value)
                {
                    double oldVal = EpsilonB;
                    double value_ = value;
                    EpsilonB = value_;
                    firePropertyChanged("RSEpsilonB", oldVal, value_);
                }
            }
        }

        public double RSSigmaB
        {
            get { return SigmaB; }
            set
            {
                if (SigmaB != value)
                {
                    double oldVal = SigmaB;
                    double value_ = value;
                    SigmaB = value_;
                    firePropertyChanged("RSSigmaB", oldVal, value_);
                }
            }
        }

        public double RSCompX
        {
            get { return compX; }
            set
            {
                if (compX != value)
                {
                    double oldVal = compX;
                    double value_ = value;
                    compX = value_;
                    firePropertyChanged("RSCompX", oldVal, value_);
                }
            }
        }

        public double RSNedCon
        {
            get { return NedCon; }
            set
            {
                if (NedCon != value)
                {
                    double oldVal = NedCon;
                    double value_ = value;
                    NedCon = value_;
                    firePropertyChanged("RSNedCon", oldVal, value_);
                }
            }
        }

        /// <summary>
        /// Point != compares X and Y, so a new Point with equal coordinates raises no event.
        /// </summary>
        public System.Windows.Point RSRTFPt
        {
            get { return RTFPt; }
            set
            {
                if (RTFPt != value)
                {
                    System.Windows.Point oldVal = RTFPt;
                    System.Windows.Point value_ = value;
                    RTFPt = value_;
                    firePropertyChanged("RSRTFPt", oldVal, value_);
                }
            }
        }

        public System.Windows.Point RSRCFPt
        {
            get { return RCFPt; }
            set
            {
                if (RCFPt != value)
                {
                    System.Windows.Point oldVal = RCFPt;
                    System.Windows.Point value_ = value;
                    RCFPt = value_;
                    firePropertyChanged("RSRCFPt", oldVal, value_);
                }
            }
        }

        /// <summary>
        /// Assigning a new list here raises no change event, unlike the RS properties; AddMsg and
        /// RemoveMsg raise one themselves.
        /// </summary>
        public IList<IValidationMessage> MessageList
        {
            get
            {
                return this.messageList;
            }
            set
            {
                this.messageList = value;
            }
        }

        /// <summary>
        /// The V properties return and replace the failure-mode objects without raising events or
        /// checking for null. Clear skips a null entry, but IsFailed and BetaMax read every one of
        /// them directly.
        /// </summary>
        public ISteelTensionFailure VSTF
        {
            get { return STF; }
            set { STF = value; }
        }

        public IPullOutFailure VPOF
        {
            get { return POF; }
            set { POF = value; }
        }

        public IConcreteConeFailure VCCF
        {
            get { return CCF; }
            set { CCF = value; }
        }

        public ISplittingFailure VSPF
        {
            get { return SPF; }
            set { SPF = value; }
        }

        public IBlowOutFailure VBOF
        {
            get { return BOF; }
            set { BOF = value; }
        }

        public ISteelShearFailure VSSF
        {
            get { return SSF; }
            set { SSF = value; }
        }

        public IConcreteEdgeFailure VCEF
        {
            get { return CEF; }
            set { CEF = value; }
        }

        public IConcretePrayOutFailure VCPF
        {
            get { return CPF; }
            set { CPF = value; }
        }

        public ICombinedTensionShearSteelFailure VCTSSF
        {
            get { return CTSSF; }
            set { CTSSF = value; }
        }

        public ICombinedTensionShearOtherFailure VCTSOF
        {
            get { return CTSOF; }
            set { CTSOF = value; }
        }

        public IReinforcementInTensionSteelFailure VRTSF
        {
            get { return RTSF; }
            set { RTSF = value; }
        }

        public IReinforcementInTensionAnchorageFailure VRTAF
        {
            get { return RTAF; }
            set { RTAF = value; }
        }

        public IReinforcementInShearSteelFailure VRSSF
        {
            get { return RSSF; }
            set { RSSF = value; }
        }

        public IReinforcementInShearAnchorageFailure VRSAF
        {
            get { return RSAF; }
            set { RSAF = value; }
        }

        /// <summary>
        /// True as soon as any of the fourteen failure modes reports IsFailed. For the four classes
        /// in this file that means Relevant is true and Beta &lt;= 1 does not hold, so a mode with
        /// Relevant false never causes failure.
        /// </summary>
        public bool IsFailed
        {
            get
            {
                if (VSTF.IsFailed == true || VPOF.IsFailed == true ||
                    VCCF.IsFailed == true || VSPF.IsFailed == true ||
                    VRTSF.IsFailed == true || VRTAF.IsFailed == true ||
                    VBOF.IsFailed == true || VSSF.IsFailed == true ||
                    VCEF.IsFailed == true || VCPF.IsFailed == true ||
                    VRSSF.IsFailed == true || VRSAF.IsFailed == true ||
                    VCTSSF.IsFailed == true || VCTSOF.IsFailed == true) return true;
                else return false;
            }
        }

        /// <summary>
        /// Highest Beta among the relevant failure modes, starting from 0.0. The result is 0 when
        /// no mode is relevant, and a negative Beta never appears. Most modes add one value;
        /// blow-out and concrete edge hold arrays of Beta entries.
        /// </summary>
        public double BetaMax
        {
            get
            {
                double resultBeta = 0.0;
                resultBeta = VSTF.Relevant == true ? Math.Max(resultBeta, VSTF.Beta) : resultBeta;
                resultBeta = VPOF.Relevant == true ? Math.Max(resultBeta, VPOF.Beta) : resultBeta;
                resultBeta = VCCF.Relevant == true ? Math.Max(resultBeta, VCCF.Beta) : resultBeta;
                resultBeta = VSPF.Relevant == true ? Math.Max(resultBeta, VSPF.Beta) : resultBeta; 
                
                resultBeta = VRTSF.Relevant == true ? Math.Max(resultBeta, VRTSF.Beta) : resultBeta;
                resultBeta = VRTAF.Relevant == true ? Math.Max(resultBeta, VRTAF.Beta) : resultBeta;

                // Finds the index of the largest of the four blow-out entries; the strict > keeps
                // the lower index on a tie. For Beta {0.4, 0.9, 0.9, 0.2} the index ends at 1 and
                // 0.9 is used. The entries are read before Relevant is checked, so the array needs
                // four elements even for a mode that is not relevant.
                int index = 0;
                if (VBOF.Beta[1] > VBOF.Beta[index]) index = 1;
                if (VBOF.Beta[2] > VBOF.Beta[index]) index = 2;
                if (VBOF.Beta[3] > VBOF.Beta[index]) index = 3;
                resultBeta = VBOF.Relevant == true ? Math.Max(resultBeta, VBOF.Beta[index]) : resultBeta;
                resultBeta = VSSF.Relevant == true ? Math.Max(resultBeta, VSSF.Beta) : resultBeta;
                // Concrete edge contributes two values: the Beta entry chosen by DecisiveCase and
                // Beta_Vh. A DecisiveCase outside 0..3 (none yet) adds no Beta entry, as in IsFailed.
                resultBeta = VCEF.Relevant == true && VCEF.DecisiveCase >= 0 && VCEF.DecisiveCase <= 3 ? Math.Max(resultBeta, VCEF.Beta[VCEF.DecisiveCase]) : resultBeta;
                resultBeta = VCEF.Relevant == true ? Math.Max(resultBeta, VCEF.Beta_Vh) : resultBeta;
                resultBeta = VCPF.Relevant == true ? Math.Max(resultBeta, VCPF.Beta) : resultBeta;
                resultBeta = VRSSF.Relevant == true ? Math.Max(resultBeta, VRSSF.Beta) : resultBeta;
                resultBeta = VRSAF.Relevant == true ? Math.Max(resultBeta, VRSAF.Beta) : resultBeta;
                resultBeta = VCTSSF.Relevant == true ? Math.Max(resultBeta, VCTSSF.Beta) : resultBeta;
                resultBeta = VCTSOF.Relevant == true ? Math.Max(resultBeta, VCTSOF.Beta) : resultBeta;
                return resultBeta;
            }
        }

        /// <summary>
        /// Starts at 100 and GetObjectData saves it, but it is neither written to nor read from
        /// XML, and Clear leaves it unchanged.
        /// </summary>
        public double PermittedMaxUtilisation
        {
            get
            {
                return permittedMaxUtilisation;
            }
            set
            {
                if (permittedMaxUtilisation != value)
                {
                    double oldVal = permittedMaxUtilisation;
                    double value_ = value;
                    permittedMaxUtilisation = value_;
                    firePropertyChanged("PermittedMaxUtilisation", oldVal, value_);
                }
            }
        }
        #endregion

        #region ISerializable Members

        /// <summary>
        /// Writes the same fields, under the same keys, that the serialization constructor reads.
        /// SetType(this.GetType()) records the runtime type, so a derived type is read back as
        /// itself.
        /// </summary>
        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.SetType(this.GetType());
            info.AddValue("NedList", this.NedList);
            info.AddValue("eNx", this.eNx);
            info.AddValue("eNy", this.eNy);
            info.AddValue("NedGroup", this.NedGroup);
            info.AddValue("NedBoltMax", this.NedBoltMax);
            info.AddValue("EpsilonB", this.EpsilonB);
            info.AddValue("SigmaB", this.SigmaB);
            info.AddValue("compX", this.compX);
            info.AddValue("NedCon", this.NedCon);
            info.AddValue("RTFPt", this.RTFPt);
            info.AddValue("RCFPt", this.RCFPt);
            info.AddValue("VedList", this.VedList);
            info.AddValue("VedxList", this.VedxList);
            info.AddValue("VedyList", this.VedyList);
            info.AddValue("PermittedMaxUtilisation", this.PermittedMaxUtilisation);

        }

        #endregion
        #region IDataXMLValues Members

        /// <summary>
        /// Builds the XML text by hand. Each number goes through ToString("0.##"), which rounds to
        /// at most two decimals and drops trailing zeros: 3.14159 becomes 3.14 and 2.0 becomes 2.
        /// The format follows the current culture, so the decimal separator depends on machine
        /// settings. Because Equals compares this text, 1.001 and 1.004 count as equal, since both
        /// print as 1.
        /// </summary>
        public string GetXMLValues()
        {
            StringBuilder val = new StringBuilder();
            val.Append("<Results>");

            {
                // Each list becomes a wrapper element with one child per entry; an empty list
                // still gives the opening and closing tags.
                val.Append("<NedList>");
                for (int i = 0; i < this.NedList.Count; i++)
                {
                    val.Append(SellaVia.XML.ValueString("Ned", this.NedList[i].ToString("0.##")));
                }
                val.Append("</NedList>");
            }
            // Scalars follow in a fixed order. SetXMLValues finds them by name, so the order
            // affects only Equals, which compares the text.
            val.Append(SellaVia.XML.ValueString("eNx", this.eNx.ToString("0.##")));
            val.Append(SellaVia.XML.ValueString("eNy", this.eNy.ToString("0.##")));
            val.Append(SellaVia.XML.ValueString("NedGroup", this.NedGroup.ToString("0.##")));
            val.Append(SellaVia.XML.ValueString("NedBoltMax", this.NedBoltMax.ToString("0.##")));
            val.Append(SellaVia.XML.ValueString("EpsilonB", this.EpsilonB.ToString("0.##")));
            val.Append(SellaVia.XML.ValueString("SigmaB", this.SigmaB.ToString("0.##")));
            val.Append(SellaVia.XML.ValueString("compX", this.compX.ToString("0.##")));
            val.Append(SellaVia.XML.ValueString("NedCon", this.NedCon.ToString("0.##")));
            {
                // Each point becomes a wrapper element with X and Y children, the layout that
                // SetXMLValues reads back.
                val.Append("<RTFPt>");
                val.Append(SellaVia.XML.ValueString("X", this.RTFPt.X.ToString("0.##")));
                val.Append(SellaVia.XML.ValueString("Y", this.RTFPt.Y.ToString("0.##")));
                val.Append("</RTFPt>");
            }
            {
                val.Append("<RCFPt>");
                val.Append(SellaVia.XML.ValueString("X", this.RCFPt.X.ToString("0.##")));
                val.Append(SellaVia.XML.ValueString("Y", this.RCFPt.Y.ToString("0.##")));
                val.Append("</RCFPt>");
            }

            {
                val.Append("<VedList>");
                for (int i = 0; i < this.VedList.Count; i++)
                {
                    val.Append(SellaVia.XML.ValueString("Ved", this.VedList[i].ToString("0.##")));
                }
                val.Append("</VedList>");
            }

            {
                val.Append("<VedxList>");
                for (int i = 0; i < this.VedxList.Count; i++)
                {
                    val.Append(SellaVia.XML.ValueString("Vedx", this.VedxList[i].ToString("0.##")));
                }
                val.Append("</VedxList>");
            }

            {
                val.Append("<VedyList>");
                for (int i = 0; i < this.VedyList.Count; i++)
                {
                    val.Append(SellaVia.XML.ValueString("Vedy", this.VedyList[i].ToString("0.##")));
                }
                val.Append("</VedyList>");
            }
            val.Append("</Results>");

            return val.ToString();
        }

        /// <summary>
        /// Expects the parent node that contains a Results element, not the Results element itself.
        /// A null node or a missing Results child returns without changing anything. Every value is
        /// read from the "value" attribute, with 0.0 passed as the fallback.
        /// </summary>
        public void SetXMLValues(System.Xml.XmlNode xmlNode)
        {
            if (xmlNode == null) return;
            xmlNode = xmlNode.SelectSingleNode("Results");
            if (xmlNode == null) return;

            {
                // Values are appended with Add, so entries already in NedList stay ahead of the
                // loaded ones. A missing NedList element leaves the list as it was.
                System.Xml.XmlNode xn1 = xmlNode.SelectSingleNode("NedList");
                if (xn1 != null)
                {
                    // Every child node is read in document order, whatever its element name.
                    for (int i = 0; i < xn1.ChildNodes.Count; i++)
                    {

                        double Ned = SellaVia.XML.GetAttributes<double>(xn1.ChildNodes[i], "value", 0.0);
                        this.NedList.Add(Ned);
                    }
                }
            }
            this.eNx = SellaVia.XML.GetAttributes<double>(xmlNode.SelectSingleNode("eNx"), "value", 0.0);
            this.eNy = SellaVia.XML.GetAttributes<double>(xmlNode.SelectSingleNode("eNy"), "value", 0.0);
            this.NedGroup = SellaVia.XML.GetAttributes<double>(xmlNode.SelectSingleNode("NedGroup"), "value", 0.0);
            this.NedBoltMax = SellaVia.XML.GetAttributes<double>(xmlNode.SelectSingleNode("NedBoltMax"), "value", 0.0);
            this.EpsilonB = SellaVia.XML.GetAttributes<double>(xmlNode.SelectSingleNode("EpsilonB"), "value", 0.0);
            this.SigmaB = SellaVia.XML.GetAttributes<double>(xmlNode.SelectSingleNode("SigmaB"), "value", 0.0);
            this.compX = SellaVia.XML.GetAttributes<double>(xmlNode.SelectSingleNode("compX"), "value", 0.0);
            this.NedCon = SellaVia.XML.GetAttributes<double>(xmlNode.SelectSingleNode("NedCon"), "value", 0.0);
            {
                System.Xml.XmlNode xn1 = xmlNode.SelectSingleNode("RTFPt");
                double X = SellaVia.XML.GetAttributes<double>(xn1.SelectSingleNode("X"), "value", 0.0);
                double Y = SellaVia.XML.GetAttributes<double>(xn1.SelectSingleNode("Y"), "value", 0.0);
                this.RTFPt = new System.Windows.Point(X, Y);
            }
            {
                System.Xml.XmlNode xn1 = xmlNode.SelectSingleNode("RCFPt");
                double X = SellaVia.XML.GetAttributes<double>(xn1.SelectSingleNode("X"), "value", 0.0);
                double Y = SellaVia.XML.GetAttributes<double>(xn1.SelectSingleNode("Y"), "value", 0.0);
                this.RCFPt = new System.Windows.Point(X, Y);
            }
            {
                // VedList, VedxList and VedyList load the same way as NedList: values are
                // appended, and a missing element is skipped.
                System.Xml.XmlNode xn1 = xmlNode.SelectSingleNode("VedList");
                if (xn1 != null)
                {
                    for (int i = 0; i < xn1.ChildNodes.Count; i++)
                    {

                        double Ved = SellaVia.XML.GetAttributes<double>(xn1.ChildNodes[i], "value", 0.0);
                        this.VedList.Add(Ved);
                    }
                }
            }
            {
                System.Xml.XmlNode xn1 = xmlNode.SelectSingleNode("VedxList");
                if (xn1 != null)
                {
                    for (int i = 0; i < xn1.ChildNodes.Count; i++)
                    {

                        double Vedx = SellaVia.XML.GetAttributes<double>(xn1.ChildNodes[i], "value", 0.0);
                        this.VedxList.Add(Vedx);
                    }
                }
            }
            {
                System.Xml.XmlNode xn1 = xmlNode.SelectSingleNode("VedyList");
                if (xn1 != null)
                {
                    for (int i = 0; i < xn1.ChildNodes.Count; i++)
                    {
                        double Vedy = SellaVia.XML.GetAttributes<double>(xn1.ChildNodes[i], "value", 0.0);
                        this.VedyList.Add(Vedy);
                    }
                }
            }
        }
        #endregion

        /// <summary>
        /// NedList has no initializer because both constructors assign it.
        /// </summary>
        private List<double> NedList;
        private double eNx;
        private double eNy;
        private double NedGroup;
        private double NedBoltMax;
        private double EpsilonB;
        private double SigmaB;
        private double compX;
        /// <summary>
        /// With respect to the position of the neutral axis
        /// In the case of Concrete Prayout, but not applicable because it is Eccentric
        /// Concrete of NedCon are calculated for factors and edge failure Psi_ec and Psi_alpha Psi_s
        /// </summary>
        private double NedCon;
        private System.Windows.Point RTFPt;
        private System.Windows.Point RCFPt;
        private double VedBoltMax;

        /// <summary>
        /// These lists are initialized here, so the default constructor needs no extra step; the
        /// serialization constructor replaces them with the stored lists.
        /// </summary>
        private List<double> VedList = new List<double>();
        private List<double> VedxList = new List<double>();
        private List<double> VedyList = new List<double>();

        private IList<IValidationMessage> messageList = new List<IValidationMessage>();

        private ISteelTensionFailure STF;
        private IPullOutFailure POF;
        private IConcreteConeFailure CCF;
        private ISplittingFailure SPF;
        private IBlowOutFailure BOF;
        private IReinforcementInTensionSteelFailure RTSF;
        private IReinforcementInTensionAnchorageFailure RTAF;
        private ISteelShearFailure SSF;
        private IConcreteEdgeFailure CEF;
        private IConcretePrayOutFailure CPF;
        private IReinforcementInShearSteelFailure RSSF;
        private IReinforcementInShearAnchorageFailure RSAF;
        private ICombinedTensionShearSteelFailure CTSSF;
        private ICombinedTensionShearOtherFailure CTSOF;
        /// <summary>
        /// The default 100 applies to a new instance; the serialization constructor overwrites it
        /// with the stored value.
        /// </summary>
        private double permittedMaxUtilisation = 100;
        #region IEquatable<IResults> Members

        /// <summary>
        /// Two results are equal when their XML text matches. Failure modes, messages, VedBoltMax
        /// and PermittedMaxUtilisation take no part in the comparison.
        /// </summary>
        public bool Equals(IResults obj)
        {
            // A null argument gives false. Otherwise both sides build their full XML string, so
            // each call produces two complete serializations.
            if (obj == null) return false;

            return string.Equals(this.GetXMLValues(), obj.GetXMLValues());
        }

        #endregion
        /// <summary>
        /// Resets every numeric result to 0, empties the lists in place so the same instances stay
        /// referenced, and clears each failure mode that is not null. No change events are raised,
        /// and PermittedMaxUtilisation is left unchanged.
        /// </summary>
        public void Clear()
        {
            this.NedList.Clear();
            this.eNx = 0.0;
            this.eNy = 0.0;
            this.NedGroup = 0.0;
            this.NedBoltMax = 0.0;
            this.EpsilonB = 0.0;
            this.SigmaB = 0.0;
            this.compX = 0.0;
            this.NedCon = 0.0;
            this.RTFPt = new System.Windows.Point(0, 0);
            this.RCFPt = new System.Windows.Point(0, 0);
            this.VedList.Clear();
            this.VedxList.Clear();
            this.VedyList.Clear();

            this.VedBoltMax = 0.0;
            // Each failure mode is cleared in place rather than replaced, so references handed out
            // through the V properties stay valid.
            if (this.STF != null) this.STF.Clear();
            if (this.POF != null) this.POF.Clear();
            if (this.CCF != null) this.CCF.Clear();
            if (this.SPF != null) this.SPF.Clear();
            if (this.BOF != null) this.BOF.Clear();
            if (this.SSF != null) this.SSF.Clear();
            if (this.CEF != null) this.CEF.Clear();
            if (this.CPF != null) this.CPF.Clear();
            if (this.CTSSF != null) this.CTSSF.Clear();
            if (this.CTSOF != null) this.CTSOF.Clear();
            if (this.RTSF != null) this.RTSF.Clear();
            if (this.RTAF != null) this.RTAF.Clear();
            if (this.RSSF != null) this.RSSF.Clear();
            if (this.RSAF != null) this.RSAF.Clear();
            // Only the messages that a calculation adds (VCEF_UNSAVECASE, NOEQUILIBRIUM, VRTAF_LBD
            // and VRSAF_LBD) are dropped. Every other message survives Clear.
            for (int i = 0; i < messageList.Count; i++)
            {
                IValidationMessage msg = messageList[i];
                if (msg.ID == (int)EValidationMessageID.VCEF_UNSAVECASE || msg.ID == (int)EValidationMessageID.NOEQUILIBRIUM || msg.ID == (int)EValidationMessageID.VRTAF_LBD || msg.ID == (int)EValidationMessageID.VRSAF_LBD)
                {
                    messageList.Remove(msg);
                    // Stepping i back after Remove makes the next pass look at the element that
                    // moved into slot i. With three matching messages in a row, each is removed
                    // and none is skipped.
                    i--;
                }
            }
        }

        /// <summary>
        /// Relays a property-change event from another object under the same property name and
        /// passes the original event arguments on.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough()]
        private void OnPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            this.firePropertyChanged(e.PropertyName, e);
        }

        /// <summary>
        /// Adds the message only when Contains finds no equal one, but raises the MessageList event
        /// either way, with null as the old value. Listeners cannot tell from the event whether
        /// anything was added.
        /// </summary>
        public void AddMsg(EValidationMessageType type, EValidationMessageID id, string messageString)
        {
            ValidationMessage message = new ValidationMessage(id, type, messageString);

            if (!this.MessageList.Contains(message))
                this.MessageList.Add(message);
            firePropertyChanged<IList<IValidationMessage>>("MessageList", null, this.MessageList);
        }

        /// <summary>
        /// Removes the first message equal to the one built from the arguments, and raises the
        /// MessageList event even when nothing matched.
        /// </summary>
        public void RemoveMsg(EValidationMessageType type, EValidationMessageID id, string messageString)
        {
            ValidationMessage message = new ValidationMessage(id, type, messageString);
            foreach (ValidationMessage msg in messageList)
            {
                if (msg.Equals(message))
                {
                    messageList.Remove(msg);
                    // Leaving the loop right after Remove matters: a foreach over a List<T> that
                    // has changed throws on its next step.
                    break;
                }
            }
            firePropertyChanged<IList<IValidationMessage>>("MessageList", null, this.MessageList);
        }

        /// <summary>
        /// False as soon as any message has type Error. Messages of other types don't count, and an
        /// empty list gives true.
        /// </summary>
        public bool IsInputValid
        {
            get
            {
                foreach (ValidationMessage m in MessageList)
                {
                    if (m.Type == EValidationMessageType.Error) return false;
                }
                return true;
            }
        }
    }
    #region Steel Tension Failure
    /// <summary>
    /// Holds Neds, NRks and GammaMs together with the Beta that Verification derives from them and
    /// a Comment.
    /// </summary>
    public class SteelTensionFailure : ISteelTensionFailure
    {
        #region IPartFailure Members

        /// <summary>
        /// Is or not this failure is considered in this calculation section
        /// </summary>
        public bool Relevant { get; set; }

        #endregion

        #region ISteelTensionFailure Members

        public double Neds { get; set; }
        public double NRks { get; set; }
        public double GammaMs { get; set; }

        #endregion

        #region IFailureStatus Members

        public double Beta { get; set; }
        public string Comment { get; set; }

        /// <summary>
        /// &amp;&amp; binds tighter than ||, so the test reads (Relevant and Beta &lt;= 1) or not
        /// Relevant. Failure is reported only when Relevant is true and Beta &lt;= 1 does not hold:
        /// with Relevant true, Beta 1.0 passes and Beta 1.2 fails.
        /// </summary>
        public bool IsFailed
        {
            get
            {
                if (Relevant == true && Beta <= 1 || Relevant == false) return false;
                else return true;
            }
        }

        #endregion
        #region IRecalc Members
        /// <summary>
        /// Returns the object to the state of a new one, except that Comment becomes an empty
        /// string instead of null.
        /// </summary>
        public void Clear()
        {
            this.Relevant = false;
            this.Beta = 0;
            this.Comment = "";
            this.Neds = 0;
            this.NRks = 0;
            this.GammaMs = 0;
        }
        #endregion
        /// <summary>
        /// Beta is Neds divided by (NRks / GammaMs). For example, Neds 10, NRks 30 and GammaMs 1.5
        /// give 30 / 1.5 = 20 and Beta 0.5, so the method returns true; Beta exactly 1 also passes.
        /// Relevant is neither read nor set here.
        /// </summary>
        public bool Verification()
        {

            // Double division never throws. NRks 0 with Neds 10 gives Beta of positive infinity
            // and a false result. GammaMs 0 with a positive NRks makes the divisor infinite, so
            // Beta becomes 0.
            Beta = Neds / (NRks / GammaMs);

            return Beta > 1 ? false : true;
        }
    }
    #endregion

    #region Pull-Out Failure
    /// <summary>
    /// Holds Nedp, NRkp, GammaMp and Psi_c with a Beta and a Comment. It has no Verification
    /// method, so Beta must be assigned through its setter.
    /// </summary>
    public class PullOutFailure : IPullOutFailure
    {
        #region IPartFailure Members

        /// <summary>
        /// Is or not this failure is considered in this calculation section
        /// </summary>
        public bool Relevant { get; set; }

        #endregion

        #region IPullOutFailure Members

        public double Nedp { get; set; }
        public double NRkp { get; set; }
        public double GammaMp { get; set; }
        public double Psi_c { get; set; }

        #endregion
        #region IFailureStatus Members

        public double Beta { get; set; }
        public string Comment { get; set; }

        /// <summary>
        /// Same rule as SteelTensionFailure.IsFailed: only a relevant check whose Beta is not at
        /// most 1 counts as failed.
        /// </summary>
        public bool IsFailed
        {
            get
            {
                if (Relevant == true && Beta <= 1 || Relevant == false) return false;
                else return true;
            }
        }

        #endregion
        #region IRecalc Members
        /// <summary>
        /// Resets every member and leaves Comment as an empty string.
        /// </summary>
        public void Clear()
        {
            this.Relevant = false;
            this.Beta = 0;
            this.Comment = "";
            this.Nedp = 0;
            this.NRkp = 0;
            this.GammaMp = 0;
            this.Psi_c = 0;
        }
        #endregion
    }
    #endregion

    #region Concrete Cone Failure
    /// <summary>
    /// Holds the concrete cone values, plus EcN, Psi_ecn, Psi_mn and K_cr from the region further
    /// down; Beta is assigned from outside.
    /// </summary>
    public class ConcreteConeFailure : IConcreteConeFailure
    {
        #region IPartFailure Members
        /// <summary>
        /// Is or not this failure is considered in this calculation section
        /// </summary>
        public bool Relevant { get; set; }
        #endregion

        #region IConcreteConeFailure Members

        public double Nedc { get; set; }
        public double NRkc0 { get; set; }
        public double NRkc { get; set; }
        public double GammaMc { get; set; }

        public double A_cN { get; set; }
        public double A_cN0 { get; set; }
        public double C_crN { get; set; }
        public double S_crN { get; set; }
        public double Cmin { get; set; }
        public double Psi_sn { get; set; }
        public double Hef { get; set; }
        public double Psi_ren { get; set; }

        #endregion

        #region IFailureStatus Members

        public double Beta { get; set; }
        public string Comment { get; set; }

        /// <summary>
        /// Same failure rule as the other classes here: Relevant true and Beta &lt;= 1 not holding.
        /// </summary>
        public bool IsFailed
        {
            get
            {
                if (Relevant == true && Beta <= 1 || Relevant == false) return false;
                else return true;
            }
        }

        #endregion
        #region IRecalc Members
        /// <summary>
        /// Resets the inputs and also EcN, Psi_ecn, Psi_mn and K_cr, so none of them carries over
        /// into the next calculation.
        /// </summary>
        public void Clear()
        {
            this.Relevant = false;
            this.Beta = 0;
            this.Comment = "";
            this.Nedc = 0;
            this.NRkc0 = 0;
            this.NRkc = 0;
            this.GammaMc = 0;
            this.A_cN = 0;
            this.A_cN0 = 0;
            this.C_crN = 0;
            this.S_crN = 0;
            this.Cmin = 0;
            this.Psi_sn = 0;
            this.Psi_mn = 0;
            this.Hef = 0;
            this.Psi_ren = 0;
            this.EcN = 0;
            this.Psi_ecn = 0;
            this.K_cr = 0;
        }
        #endregion

        #region IConcrete Cone 2016 Jan.
        public double EcN
        {
            get;
            set;
        }

        public double Psi_ecn
        {
            get;
            set;
        }
        public double Psi_mn
        {
            get;
            set;
        }
        public double K_cr
        {
            get;
            set;
        }
        #endregion
    }
    #endregion

    #region Splitting Failure
    /// <summary>
    /// Holds the splitting values and their Beta; nothing in this class computes Beta.
    /// </summary>
    public class SplittingFailure : ISplittingFailure
    {
        #region IPartFailure Members
        /// <summary>
        /// Is or not this failure is considered in this calculation section
        /// </summary>
        public bool Relevant { get; set; }
        #endregion

        #region ISplittingFailure Members

        public double Nedsp { get; set; }
        public double NRksp { get; set; }
        public double NRk0 { get; set; }
        public double GammaMsp { get; set; }

        public double A_cN { get; set; }
        public double A_cN0 { get; set; }
        public double Hef { get; set; }
        public double C_crsp { get; set; }
        public double S_crsp { get; set; }
        public double Psi_sn { get; set; }
        public double Psi_ren { get; set; }
        public double Psi_ecn { get; set; }
        public double Psi_hsp { get; set; }

        #endregion

        #region IFailureStatus Members

        public double Beta { get; set; }
        public string Comment { get; set; }

        /// <summary>
        /// Same failure rule as the other classes in this file.
        /// </summary>
        public bool IsFailed
        {
            get
            {
                if (Relevant == true && Beta <= 1 || Relevant == false) return false;
                else return true;
            }
        }

        #endregion
        #region IRecalc Members
        /// <summary>
        /// Resets Relevant and every numeric member to 0, and Comment to an empty string.
        /// </summary>
        public void Clear()
        {
            this.Relevant = false;
            this.Beta = 0;
            this.Comment = "";
            this.Nedsp = 0;
            this.NRksp = 0;
            this.NRk0 = 0;
            this.GammaMsp = 0;
            this.A_cN = 0;
            this.A_cN0 = 0;
            this.Hef = 0;
            this.C_crsp = 0;
            this.S_crsp = 0;
            this.Psi_sn = 0;
            this.Psi_ren = 0;
            this.Psi_ecn = 0;
            this.Psi_hsp = 0;
        }
        #endregion
    }
    #endregion
}
