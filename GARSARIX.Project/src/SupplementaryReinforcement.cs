using System;
using System.Text;
using System.Xml;
using GARSARIX.Contracts;

using SellaVia;

namespace GARSARIX.Project
{
    /// <summary>
    /// Supplementary reinforcement: bar diameter (mm), yield stress (N/mm2), shape, bond condition
    /// and number of legs, saved as a SupRe{kind} element of Re{kind}_ values. Equals compares that
    /// text.
    /// </summary>
    [Serializable]
    abstract class SupplementaryReinforcement : NotifyPropertyChanged
    {
        private readonly string kind;
        protected double ds;
        protected double fyk;
        protected int shape;
        protected int bond;
        protected int count;

        protected SupplementaryReinforcement(string kind)
        {
            this.kind = kind;
        }

        public string GetXMLValues()
        {
            string re = "Re" + kind + "_";
            StringBuilder str = new StringBuilder();
            str.Append("<SupRe" + kind + ">");
            str.Append(XML.ValueString(re + "Ds", ds.ToString()));
            str.Append(XML.ValueString(re + "Fyk", fyk.ToString()));
            str.Append(XML.ValueString(re + "Shape", shape.ToString()));
            str.Append(XML.ValueString(re + "Bond", bond.ToString()));
            str.Append(XML.ValueString(re + "Count", count.ToString()));
            str.Append("</SupRe" + kind + ">");
            return str.ToString();
        }

        /// <summary>Expects the parent of the SupRe{kind} element; loading raises no change notifications.</summary>
        public void SetXMLValues(XmlNode xmlNode)
        {
            xmlNode = xmlNode?.SelectSingleNode("SupRe" + kind);
            if (xmlNode == null)
                return;
            string re = "Re" + kind + "_";
            ds = xmlNode.SelectSingleNode(re + "Ds").GetAttributes("value", 0.0);
            fyk = xmlNode.SelectSingleNode(re + "Fyk").GetAttributes("value", 0.0);
            shape = xmlNode.SelectSingleNode(re + "Shape").GetAttributes("value", 0);
            bond = xmlNode.SelectSingleNode(re + "Bond").GetAttributes("value", 0);
            count = xmlNode.SelectSingleNode(re + "Count").GetAttributes("value", 0);
        }
    }

    /// <summary>
    /// Supplementary tension reinforcement under the anchor heads, saved as a SupReT element.
    /// </summary>
    [Serializable]
    class SupplementaryReinforcementT : SupplementaryReinforcement, ISupplementaryReinforcementT
    {
        public SupplementaryReinforcementT() : base("T") { }

        public double ReT_Ds { get => ds; set => setValue(ref ds, value, "ReT_Ds"); }
        public double ReT_Fyk { get => fyk; set => setValue(ref fyk, value, "ReT_Fyk"); }
        public int ReT_Shape { get => shape; set => setValue(ref shape, value, "ReT_Shape"); }
        public int ReT_Bond { get => bond; set => setValue(ref bond, value, "ReT_Bond"); }
        public int ReT_Count { get => count; set => setValue(ref count, value, "ReT_Count"); }

        public bool Equals(ISupplementaryReinforcementT obj)
        {
            return obj != null && string.Equals(GetXMLValues(), obj.GetXMLValues());
        }
    }

    /// <summary>
    /// Supplementary shear reinforcement at the edge: the same values as the tension reinforcement,
    /// saved as a SupReS element.
    /// </summary>
    [Serializable]
    class SupplementaryReinforcementS : SupplementaryReinforcement, ISupplementaryReinforcementS
    {
        public SupplementaryReinforcementS() : base("S") { }

        public double ReS_Ds { get => ds; set => setValue(ref ds, value, "ReS_Ds"); }
        public double ReS_Fyk { get => fyk; set => setValue(ref fyk, value, "ReS_Fyk"); }
        public int ReS_Shape { get => shape; set => setValue(ref shape, value, "ReS_Shape"); }
        public int ReS_Bond { get => bond; set => setValue(ref bond, value, "ReS_Bond"); }
        public int ReS_Count { get => count; set => setValue(ref count, value, "ReS_Count"); }

        public bool Equals(ISupplementaryReinforcementS obj)
        {
            return obj != null && string.Equals(GetXMLValues(), obj.GetXMLValues());
        }
    }
}
