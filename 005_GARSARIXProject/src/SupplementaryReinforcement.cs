using System;
using System.Text;
using System.Xml;
using GARSARIX.Contracts;

using SellaVia;

namespace GARSARIX.Project
{
    /// <summary>
    /// Supplementary tension reinforcement under the anchor heads: bar diameter (mm), yield stress
    /// (N/mm2), shape, bond condition and number of legs, saved as a SupReT element. Equals compares
    /// that text.
    /// </summary>
    [Serializable]
    class SupplementaryReinforcementT : NotifyPropertyChanged, ISupplementaryReinforcementT
    {
        private double ds;
        private double fyk;
        private int shape;
        private int bond;
        private int count;

        public double ReT_Ds { get => ds; set => setValue(ref ds, value, "ReT_Ds"); }
        public double ReT_Fyk { get => fyk; set => setValue(ref fyk, value, "ReT_Fyk"); }
        public int ReT_Shape { get => shape; set => setValue(ref shape, value, "ReT_Shape"); }
        public int ReT_Bond { get => bond; set => setValue(ref bond, value, "ReT_Bond"); }
        public int ReT_Count { get => count; set => setValue(ref count, value, "ReT_Count"); }

        public bool Equals(ISupplementaryReinforcementT obj)
        {
            return obj != null && string.Equals(GetXMLValues(), obj.GetXMLValues());
        }

        public string GetXMLValues()
        {
            StringBuilder str = new StringBuilder();
            str.Append("<SupReT>");
            str.Append(XML.ValueString("ReT_Ds", ds.ToString()));
            str.Append(XML.ValueString("ReT_Fyk", fyk.ToString()));
            str.Append(XML.ValueString("ReT_Shape", shape.ToString()));
            str.Append(XML.ValueString("ReT_Bond", bond.ToString()));
            str.Append(XML.ValueString("ReT_Count", count.ToString()));
            str.Append("</SupReT>");
            return str.ToString();
        }

        /// <summary>Expects the parent of the SupReT element; loading raises no change notifications.</summary>
        public void SetXMLValues(XmlNode xmlNode)
        {
            xmlNode = xmlNode?.SelectSingleNode("SupReT");
            if (xmlNode == null)
                return;
            ds = xmlNode.SelectSingleNode("ReT_Ds").GetAttributes("value", 0.0);
            fyk = xmlNode.SelectSingleNode("ReT_Fyk").GetAttributes("value", 0.0);
            shape = xmlNode.SelectSingleNode("ReT_Shape").GetAttributes("value", 0);
            bond = xmlNode.SelectSingleNode("ReT_Bond").GetAttributes("value", 0);
            count = xmlNode.SelectSingleNode("ReT_Count").GetAttributes("value", 0);
        }
    }

    /// <summary>
    /// Supplementary shear reinforcement at the edge: the same values as the tension reinforcement,
    /// saved as a SupReS element.
    /// </summary>
    [Serializable]
    class SupplementaryReinforcementS : NotifyPropertyChanged, ISupplementaryReinforcementS
    {
        private double ds;
        private double fyk;
        private int shape;
        private int bond;
        private int count;

        public double ReS_Ds { get => ds; set => setValue(ref ds, value, "ReS_Ds"); }
        public double ReS_Fyk { get => fyk; set => setValue(ref fyk, value, "ReS_Fyk"); }
        public int ReS_Shape { get => shape; set => setValue(ref shape, value, "ReS_Shape"); }
        public int ReS_Bond { get => bond; set => setValue(ref bond, value, "ReS_Bond"); }
        public int ReS_Count { get => count; set => setValue(ref count, value, "ReS_Count"); }

        public bool Equals(ISupplementaryReinforcementS obj)
        {
            return obj != null && string.Equals(GetXMLValues(), obj.GetXMLValues());
        }

        public string GetXMLValues()
        {
            StringBuilder str = new StringBuilder();
            str.Append("<SupReS>");
            str.Append(XML.ValueString("ReS_Ds", ds.ToString()));
            str.Append(XML.ValueString("ReS_Fyk", fyk.ToString()));
            str.Append(XML.ValueString("ReS_Shape", shape.ToString()));
            str.Append(XML.ValueString("ReS_Bond", bond.ToString()));
            str.Append(XML.ValueString("ReS_Count", count.ToString()));
            str.Append("</SupReS>");
            return str.ToString();
        }

        /// <summary>Expects the parent of the SupReS element; loading raises no change notifications.</summary>
        public void SetXMLValues(XmlNode xmlNode)
        {
            xmlNode = xmlNode?.SelectSingleNode("SupReS");
            if (xmlNode == null)
                return;
            ds = xmlNode.SelectSingleNode("ReS_Ds").GetAttributes("value", 0.0);
            fyk = xmlNode.SelectSingleNode("ReS_Fyk").GetAttributes("value", 0.0);
            shape = xmlNode.SelectSingleNode("ReS_Shape").GetAttributes("value", 0);
            bond = xmlNode.SelectSingleNode("ReS_Bond").GetAttributes("value", 0);
            count = xmlNode.SelectSingleNode("ReS_Count").GetAttributes("value", 0);
        }
    }
}
