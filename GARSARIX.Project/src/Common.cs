/*
 * Holds the general calculation settings: the design code, a remark and the number of loads. Each
 * setter raises a change with the old and new values, but only when the value differs.
 * GetXMLValues writes them as a Common element, SetXMLValues reads them back from that element's
 * parent without raising changes, and Equals compares two instances by that text.
 */
using System;
using System.Text;
using System.Xml;
using GARSARIX.Contracts;

using SellaVia;
using SellaVia.Data;
using SellaVia.Measurement;

namespace GARSARIX.Project
{
    [Serializable]
    class Common : NotifyPropertyChanged, ICommon
    {
        private string remark = string.Empty;
        private int count = 1;
        private EDesignCode designCode = EDesignCode.CENTS;

        public Common()
        {
        }

        /// <summary>
        /// Number of loads/points
        /// </summary>
        public int Count
        {
            get => count;
            set
            {
                // object.Equals boxes both ints and compares their values, so it acts as a plain
                // int compare. No range is enforced, so 0 or a negative count is stored.
                if (!object.Equals(Count, value))
                {
                    var o = Count;
                    var n = value;
                    this.count = n;
                    this.firePropertyChanged("Count", o, n);
                }
            }
        }

        /// <summary>
        /// Calculation remarks (optional)
        /// </summary>
        public string Remark
        {
            get => remark;
            set
            {
                if (!string.Equals(Remark, value))
                {
                    var o = Remark;
                    var n = value;
                    this.remark = n;
                    this.firePropertyChanged("Remark", o, n);
                }
            }
        }
        /// <summary>
        /// Calculatin designe code
        /// Eta, EN etc.
        /// </summary>
        public EDesignCode DesignCode 
        {
            get => designCode;
            set
            {
                if (value != designCode)
                {
                    var o = designCode;
                    var n = value;
                    this.designCode = n;
                    this.firePropertyChanged("DesignCode", o, n);
                }
            }
        }

        public bool Equals(ICommon obj)
        {
            return obj != null &&
                string.Equals(GetXMLValues(), obj.GetXMLValues());
        }

        public string GetXMLValues()
        {
            StringBuilder str = new StringBuilder();
            str.Append("<Common>");
            // The enum is written by name, the form ParseEnum reads back in SetXMLValues.
            str.Append(SellaVia.XML.ValueString("DesignCode", this.DesignCode.ToString()));
            str.Append(SellaVia.XML.ValueString("Remark", this.Remark));
            str.Append(SellaVia.XML.ValueString("Count", this.Count.ToString()));
            str.Append("</Common>");
            return str.ToString();
        }

        public void SetXMLValues(XmlNode xmlNode)
        {
            if (xmlNode == null)
                return;


            xmlNode = xmlNode.SelectSingleNode("Common");
            if (xmlNode == null)
                return;


            // A file with no DesignCode element gets EN_1992_4 rather than the CENTS a new
            // instance starts with. When the element is present, CENTS is the fallback passed to
            // ParseEnum.
            XmlNode node = xmlNode.SelectSingleNode("DesignCode");

            if (node != null)
                this.designCode = XML.ParseEnum<EDesignCode>(xmlNode.SelectSingleNode("DesignCode"), "value", EDesignCode.CENTS);
            else
                this.designCode = EDesignCode.EN_1992_4;
            // Fields are set directly, so loading raises no change notifications. Remark falls
            // back to empty and Count to 1, the same as the fields' start values.
            this.remark = XML.GetAttributes(xmlNode.SelectSingleNode("Remark"), "value", string.Empty);
            this.count = XML.GetAttributes<int>(xmlNode.SelectSingleNode("Count"), "value", 1);
        }
    }
}
