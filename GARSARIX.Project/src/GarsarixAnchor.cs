/*
 * Describes one anchor product: its type, thread and length pick a row of a database table, and
 * that row fills the ten product values. Changing the type, thread, Length or Len raises that
 * change and then calls ReadProductValues. ReadProductValues writes through the product setters,
 * so each value it changes raises a further change. Name, TabName and MatName derive the display
 * text, the table name and the material group from the type. The state is saved both by runtime
 * serialization and as XML text; loading either way ends with the saved product values rather than
 * the table's, and Equals compares the XML text.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Text;
using System.Xml;
using GARSARIX.Contracts;
using GARSARIX.Services;

using SellaVia;
using SellaVia.Data;
using SellaVia.Measurement;

namespace GARSARIX.Project
{
    [Serializable]
    class GarsarixAnchor : NotifyPropertyChanged, IGarsarixAnchor, System.Runtime.Serialization.ISerializable
    {
        /// <summary>
        /// A new anchor is a TFIXX_GV with an M12 thread and a 70 mm length, with the values of that
        /// row of its product table (all 0 without the database service).
        /// </summary>
        private EAnchorType anchorType = EAnchorType.TFIXX_GV;
        /// <summary>
        /// The thread text is matched against the table's M column, so it must use the table's
        /// spelling, such as "M12".
        /// </summary>
        private string thread = "M12";
        private IMeasurementProperty<Linear> length = null;
        private double hef;
        private double hnom;
        private double cmin;
        private double smin;
        private double df;
        private double As;
        private double Ah;
        private double dnom;
        private double lf;
        private double k3;

        public GarsarixAnchor()
        {
            // length must exist before ReadProductValues runs, because that method returns early
            // while length is null. The first read here therefore uses M12 and 70 mm.
            length = new MeasurementProperty<Linear>("Length");
            length[Linear.mm] = 70;
            ReadProductValues();
        }

        protected GarsarixAnchor(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            // AnchorType and Thread are set first. Their setters call ReadProductValues while
            // length is still null, so it returns, and the only table read happens when Length is
            // set with all three values known. The saved product values then overwrite that row.
            this.AnchorType = (EAnchorType)info.GetValue("AnchorType", typeof(EAnchorType)); 
            this.Thread = (string)info.GetValue("Thread", typeof(string));
            this.Length = (IMeasurementProperty<Linear>)info.GetValue("Length", typeof(IMeasurementProperty<Linear>));
            this.Hef = (double)info.GetValue("Hef", typeof(double));
            this.Hnom = (double)info.GetValue("Hnom", typeof(double));
            this.Smin = (double)info.GetValue("Smin", typeof(double));
            this.Cmin = (double)info.GetValue("Cmin", typeof(double));
            this.Df = (double)info.GetValue("Df", typeof(double));
            this.AS = (double)info.GetValue("AS", typeof(double));
            this.AH = (double)info.GetValue("AH", typeof(double));
            this.Dnom = (double)info.GetValue("Dnom", typeof(double));
            this.Lf = (double)info.GetValue("Lf", typeof(double));
            this.K3 = (double)info.GetValue("K3", typeof(double));
        }

        /// <summary>
        /// Anchor type
        /// </summary>
        public EAnchorType AnchorType
        {
            get => anchorType;
            set
            {
                if (value != AnchorType)
                {
                    var o = anchorType;
                    var n = value;
                    this.anchorType = n;
                    this.firePropertyChanged("AnchorType", o, n);
                    // Called after the change is raised, so listeners see AnchorType change before
                    // any product value does. Each product value the new row changes raises its
                    // own notification.
                    ReadProductValues();
                }
            }
        }

        public string Thread
        {
            get => thread; 
            set
            {
                // Ordinal compare. A null thread is stored, and ReadProductValues then returns
                // without reading.
                if (!string.Equals(Thread, value))
                {
                    var o = Thread;
                    var n = value;
                    this.thread = n;
                    this.firePropertyChanged("Thread", o, n);
                    ReadProductValues();
                }
            }
        }


        public IMeasurementProperty<Linear> Length 
        { 
            [DebuggerStepThrough]
            get => length;
            set
            {
                // Reference comparison, as in the other measurement setters. The new object is
                // hooked so its events are forwarded, and the table is read again for its length.
                if (value != length)
                {
                    var o = length;
                    var n = value;

                    if (this.Length is INotifyPropertyChanged changed)
                    {
                        changed.PropertyChanged -= this.OnPropertyChanged;
                    }

                    this.length = n;

                    if (this.Length is INotifyPropertyChanged changed1)
                    {
                        changed1.PropertyChanged += this.OnPropertyChanged;
                    }
                    this.firePropertyChanged("Length", o, n);
                    ReadProductValues();
                }
            }
        }

        /// <summary>
        /// The length in millimetres as a plain double, backed by the same measurement object as
        /// Length.
        /// </summary>
        public double Len 
        {
            get => length[Linear.mm];
            set
            {
                // Compares numbers, so writing the current length does nothing.
                if (Len != value)
                {
                    var o = length[Linear.mm];
                    var n = value;
                    // Writes into the existing measurement object, so its reference stays and the
                    // Length setter is not involved. This setter raises "Len" and then reads the
                    // table for the new length.
                    length[Linear.mm] = n;
                    this.firePropertyChanged("Len", o, n);
                    ReadProductValues();
                }
            }
        }
        public double Hef
        {
            get => hef;
            set
            {
                // Each product value setter stores and notifies only on a differing value, with no
                // range check. A NaN always counts as a change, since NaN != NaN.
                if (value != hef)
                {
                    var o = hef;
                    var n = value;
                    this.hef = n;
                    this.firePropertyChanged("Hef", o, n);
                }
            }
        }

        public double Hnom
        {
            get => hnom;
            set
            {
                if (value != hnom)
                {
                    var o = hnom;
                    var n = value;
                    this.hnom = n;
                    this.firePropertyChanged("Hnom", o, n);
                }
            }
        }

        public double Cmin
        {
            get => cmin;
            set
            {
                if (value != cmin)
                {
                    var o = cmin;
                    var n = value;
                    this.cmin = n;
                    this.firePropertyChanged("Cmin", o, n);
                }
            }
        }

        public double Smin
        {
            get => smin;
            set
            {
                if (value != smin)
                {
                    var o = smin;
                    var n = value;
                    this.smin = n;
                    this.firePropertyChanged("Smin", o, n);
                }
            }
        }
        public double Df
        {
            get => df;
            set
            {
                if (value != df)
                {
                    var o = df;
                    var n = value;
                    this.df = n;
                    this.firePropertyChanged("Df", o, n);
                }
            }
        }
        /// <summary>
        /// Property AS and field As differ only in case; the serialization and XML keys both use
        /// "AS".
        /// </summary>
        public double AS
        {
            get => As;
            set
            {
                if (value != As)
                {
                    var o = As;
                    var n = value;
                    As = n;
                    this.firePropertyChanged("AS", o, n);
                }
            }
        }

        public double AH
        {
            get => Ah;
            set
            {
                if (value != Ah)
                {
                    var o = Ah;
                    var n = value;
                    Ah = n;
                    this.firePropertyChanged("AH", o, n);
                }
            }
        }
        public double Dnom
        {
            get => dnom;
            set
            {
                if (value != dnom)
                {
                    var o = dnom;
                    var n = value;
                    this.dnom = n;
                    this.firePropertyChanged("Dnom", o, n);
                }
            }
        }

        public double Lf
        {
            get => lf;
            set
            {
                if (value != lf)
                {
                    var o = lf;
                    var n = value;
                    this.lf = n;
                    this.firePropertyChanged("Lf", o, n);
                }
            }
        }

        public double K3
        {
            get => k3;
            set
            {
                if (value != k3)
                {
                    var o = k3;
                    var n = value;
                    this.k3 = n;
                    this.firePropertyChanged("K3", o, n);
                }
            }
        }

        /// <summary>
        /// Takes the product values of the row of its type's table (TabName) that holds its thread
        /// and length, read through the database service. Without the service or such a row the
        /// values stay. A saved project keeps what it saved: its values are set after these three.
        /// </summary>
        private void ReadProductValues()
        {
            IDataBaseService dataBase = ApplicationServices.getService<IDataBaseService>();
            // Each guard ends the read with the values kept: a null thread or length, or a type
            // whose TabName is empty because it falls outside that switch.
            if (dataBase == null || thread == null || length == null || TabName == "")
                return;
            // Only the table name is joined into the SQL text; thread and Len are passed as
            // arguments for the two parameters. For example, TFIXX_GV with M12 and 70 mm selects
            // rows of TAB_TFIXX_GV where M is M12 and Length is 70.
            DataTable table = dataBase.readDataTable("select * from " + TabName + " where M = @p0 and Length = @p1", TabName, thread, Len);
            if (table.Rows.Count == 0)
                return;
            // When several rows match, only the first is used.
            DataRow row = table.Rows[0];
            // Each column must hold a double, because the unboxing cast fails for DBNull or for
            // another numeric type such as int or decimal. The values go through the setters, so
            // each one that changes raises its change.
            Hef = (double)row["Hef"];
            Hnom = (double)row["Hnom"];
            Smin = (double)row["Smin"];
            Cmin = (double)row["Cmin"];
            Df = (double)row["Df"];
            AS = (double)row["AS"];
            AH = (double)row["AH"];
            Dnom = (double)row["Dnom"];
            Lf = (double)row["Lf"];
            K3 = (double)row["K3"];
        }

        public string Name
        {
            get
            {
                // Builds the display text from the type label, thread and length: TFIXX_GV with
                // M12 and 70 mm gives "T-FIXX GV M12x70". The "#" format drops decimals, so 70.4
                // mm shows as 70, and a length of 0 shows nothing after the x. A type outside the
                // switch gives an empty name without thread or length.
                string name = "";

                switch (anchorType)
                {
                    case EAnchorType.TFIXX_GV:
                        {
                            name += "T-FIXX GV";
                        }
                        break;
                    case EAnchorType.TFIXX_A4:
                        {
                            name += "T-FIXX A4";
                        }
                        break;
                    case EAnchorType.BOLT_1988_GV:
                        {
                            name += "1988 GV";
                        }
                        break;
                    case EAnchorType.BOLT_1988_FV:
                        {
                            name += "1988 FV";
                        }
                        break;
                    case EAnchorType.BOLT_1988_A4_50:
                        {
                            name += "1988 A4-50";
                        }
                        break;
                    case EAnchorType.BOLT_1988_A4_80:
                        {
                            name += "1988 A4-80 (bolt 8.8 FV)";
                        }
                        break;
                    case EAnchorType.BOLT_1988_A4_80_BOLT_A4:
                        {
                            name += "1988 A4-80 (bolt A4-80)";
                        }
                        break;
                    case EAnchorType.BOLT_1985_GV:
                        {
                            name += "1985 GV";
                        }
                        break;
                    case EAnchorType.PLATE_1980_GV:
                        {
                            name += "1980-P GV";
                        }
                        break;
                    case EAnchorType.PLATE_1980_FV:
                        {
                            name += "1980-P FV";
                        }
                        break;
                    case EAnchorType.PLATE_1980_A4_80:
                        {
                            name += "1980-P A4-80";
                        }
                        break;
                    case EAnchorType.HAB_H:
                        {
                            name += "HAB H";
                        }
                        break;
                    case EAnchorType.TWS_GV:
                        {
                            name += "TWS GV";
                        }
                        break;
                    default:
                        return "";
                }

                name += " " + Thread;
                name += "x" + this.length[Linear.mm].ToString("#");

                return name;
            }
        }
        public string TabName
        {
            get
            {
                // The table name is "TAB_" followed by the type's suffix, so BOLT_1988_GV gives
                // "TAB_1988_GV". A type outside the switch gives an empty string, which
                // ReadProductValues treats as having no table.
                var tabName = "TAB_";

                switch (anchorType)
                {
                    case EAnchorType.TFIXX_GV:
                        {
                            tabName += "TFIXX_GV";
                        }
                        break;
                    case EAnchorType.TFIXX_A4:
                        {
                            tabName += "TFIXX_A4";
                        }
                        break;
                    case EAnchorType.BOLT_1988_GV:
                        {
                            tabName += "1988_GV";
                        }
                        break;
                    case EAnchorType.BOLT_1988_FV:
                        {
                            tabName += "1988_FV";
                        }
                        break;
                    case EAnchorType.BOLT_1988_A4_50:
                        {
                            tabName += "1988_A4_50";
                        }
                        break;
                    case EAnchorType.BOLT_1988_A4_80:
                        {
                            tabName += "1988_A4_80";
                        }
                        break;
                    case EAnchorType.BOLT_1985_GV:
                        {
                            tabName += "1985_GV";
                        }
                        break;
                    case EAnchorType.PLATE_1980_GV:
                        {
                            tabName += "1980_GV";
                        }
                        break;
                    case EAnchorType.PLATE_1980_FV:
                        {
                            tabName += "1980_FV";
                        }
                        break;
                    case EAnchorType.PLATE_1980_A4_80:
                        {
                            tabName += "1980_A4_80";
                        }
                        break;
                    case EAnchorType.BOLT_1988_A4_80_BOLT_A4:
                        {
                            tabName += "1988_A4_80_BOLT_A4";
                        }
                        break;
                    case EAnchorType.HAB_H:
                        {
                            tabName += "HAB_H";
                        }
                        break;
                    case EAnchorType.TWS_GV:
                        {
                            tabName += "TWS_GV";
                        }
                        break;

                    default:
                        return "";
                }

                return tabName;
            }
        }

        public string MatName
        {
            get
            {
                var _matName = "";

                // Maps each type to a material group: GV, A4 or FV, or WB for HAB_H. A type
                // outside the switch gives an empty string.
                switch (anchorType)
                {
                    case EAnchorType.TFIXX_GV:
                    case EAnchorType.PLATE_1980_GV:
                    case EAnchorType.TWS_GV:
                    case EAnchorType.BOLT_1988_GV:
                    case EAnchorType.BOLT_1985_GV:
                        _matName = "GV";
                        break;
                    case EAnchorType.TFIXX_A4:
                    case EAnchorType.BOLT_1988_A4_50:
                    case EAnchorType.BOLT_1988_A4_80:
                    case EAnchorType.BOLT_1988_A4_80_BOLT_A4:
                    case EAnchorType.PLATE_1980_A4_80:
                        _matName = "A4";
                        break;
                    case EAnchorType.PLATE_1980_FV:
                    case EAnchorType.BOLT_1988_FV:
                        _matName = "FV";
                        break;
                    case EAnchorType.HAB_H:
                        _matName = "WB";
                        break;
                    default:
                        return "";
                }

                return _matName;
            }
        }

        /// <summary>
        /// The keys must match the ones the protected constructor reads. The product values are
        /// stored at full precision here, unlike the rounded XML text.
        /// </summary>
        public void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            info.SetType(this.GetType());

            info.AddValue("AnchorType", this.AnchorType);
            info.AddValue("Thread", this.Thread);
            info.AddValue("Length", this.Length);
            info.AddValue("Hef", this.Hef);
            info.AddValue("Hnom", this.Hnom);
            info.AddValue("Smin", this.Smin);
            info.AddValue("Cmin", this.Cmin);
            info.AddValue("Df", this.Df);
            info.AddValue("AS", this.AS);
            info.AddValue("AH", this.AH);
            info.AddValue("Dnom", this.Dnom);
            info.AddValue("Lf", this.Lf);
            info.AddValue("K3", this.K3);
        }

        public string GetXMLValues()
        {
            StringBuilder str = new StringBuilder();
            str.Append("<GarsarixAnchor>");
            // The type is written by enum name, the form ParseEnum reads back.
            str.Append(SellaVia.XML.ValueString("AnchorType", this.anchorType.ToString()));
            str.Append(SellaVia.XML.ValueString("Thread", this.thread));
            str.Append(SellaVia.XML.ValueString("Length", this.length[Linear.mm].ToString("0.##")));
            // Product values keep one decimal, so 62.74 becomes "62.7"; finer differences are lost
            // on save and ignored by Equals. Length keeps up to two decimals through "0.##".
            str.Append(SellaVia.XML.ValueString("Hef", this.hef.ToString("0.0")));
            str.Append(SellaVia.XML.ValueString("Hnom", this.hnom.ToString("0.0")));
            str.Append(SellaVia.XML.ValueString("Smin", this.smin.ToString("0.0")));
            str.Append(SellaVia.XML.ValueString("Cmin", this.cmin.ToString("0.0")));
            str.Append(SellaVia.XML.ValueString("Df", this.df.ToString("0.0")));
            str.Append(SellaVia.XML.ValueString("AS", this.As.ToString("0.0")));
            str.Append(SellaVia.XML.ValueString("AH", this.Ah.ToString("0.0")));
            str.Append(SellaVia.XML.ValueString("Dnom", this.dnom.ToString("0.0")));
            str.Append(SellaVia.XML.ValueString("Lf", this.lf.ToString("0.0")));
            str.Append(SellaVia.XML.ValueString("K3", this.k3.ToString("0.0")));

            str.Append("</GarsarixAnchor>");
            return str.ToString();
        }

        /// <summary>
        /// Expects the parent of the GarsarixAnchor element. A null node or a missing child leaves
        /// every value unchanged. A missing element takes the fallback given in its call: K3 falls
        /// back to 1, Length to 70 and the other doubles to 0. Fields are set directly, so loading
        /// raises no change notifications.
        /// </summary>
        public void SetXMLValues(XmlNode xmlNode)
        {
            if (xmlNode == null)
                return;

            xmlNode = xmlNode.SelectSingleNode("GarsarixAnchor");
            if (xmlNode == null)
                return;

            // Fields are written directly, so ReadProductValues does not run, and the product
            // values are exactly those in the file, not the table's.
            this.anchorType = XML.ParseEnum<EAnchorType>(xmlNode.SelectSingleNode("AnchorType"), "value", EAnchorType.TFIXX_GV);
            this.thread = XML.GetAttributes<string>(xmlNode.SelectSingleNode("Thread"), "value", "M12");

            this.length[Linear.mm] = XML.GetAttributes<double>(xmlNode.SelectSingleNode("Length"), "value", 70);
            this.hef = XML.GetAttributes<double>(xmlNode.SelectSingleNode("Hef"), "value", 0);
            this.hnom = XML.GetAttributes<double>(xmlNode.SelectSingleNode("Hnom"), "value", 0);
            this.smin = XML.GetAttributes<double>(xmlNode.SelectSingleNode("Smin"), "value", 0);
            this.cmin = XML.GetAttributes<double>(xmlNode.SelectSingleNode("Cmin"), "value", 0);
            this.df = XML.GetAttributes<double>(xmlNode.SelectSingleNode("Df"), "value", 0);
            this.As = XML.GetAttributes<double>(xmlNode.SelectSingleNode("AS"), "value", 0);
            this.Ah = XML.GetAttributes<double>(xmlNode.SelectSingleNode("AH"), "value", 0);
            this.dnom = XML.GetAttributes<double>(xmlNode.SelectSingleNode("Dnom"), "value", 0);
            this.lf = XML.GetAttributes<double>(xmlNode.SelectSingleNode("Lf"), "value", 0);
            this.k3 = XML.GetAttributes<double>(xmlNode.SelectSingleNode("K3"), "value", 1);
        }

        /// <summary>
        /// Equal when both XML texts match, so lengths compare to two decimals and product values
        /// to one. A null argument gives false.
        /// </summary>
        public bool Equals(IGarsarixAnchor obj)
        {
            return obj != null &&
                string.Equals(GetXMLValues(), obj.GetXMLValues());
        }

        /// <summary>
        /// Forwards the change events of the Length object the Length setter hooked, passing the
        /// inner name and arguments on unchanged.
        /// </summary>
        [DebuggerStepThrough]
        private void OnPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            this.firePropertyChanged(e.PropertyName, e);
        }
    }
}
