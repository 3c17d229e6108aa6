/*
 * Holds four strings describing who saved a position and with what. Each is set through setValue,
 * so only real changes are raised. GetXMLValues writes the Stamp element, and SetXMLValues reads
 * it back from under its parent.
 */
using System;
using System.Text;
using System.Xml;
using GARSARIX.Contracts;

using SellaVia;

namespace GARSARIX.Project
{
    /// <summary>
    /// File stamp of a position: version, timestamp, user ID and operating system, saved as a Stamp
    /// element. Equals compares that text.
    /// </summary>
    [Serializable]
    class Stamp : NotifyPropertyChanged, IStamp
    {
        /// <summary>
        /// The fields start empty, so a new stamp writes four empty values.
        /// </summary>
        private string versionNo = string.Empty;
        private string ts = string.Empty;
        private string uid = string.Empty;
        private string os = string.Empty;

        public string VersionNo
        {
            get => versionNo;
            // An assignment of the same string raises nothing, because setValue compares with
            // Equals first.
            set => setValue(ref versionNo, value, "VersionNo");
        }

        public string TS
        {
            get => ts;
            set => setValue(ref ts, value, "TS");
        }

        public string UID
        {
            get => uid;
            set => setValue(ref uid, value, "UID");
        }

        public string OS
        {
            get => os;
            set => setValue(ref os, value, "OS");
        }

        public bool Equals(IStamp obj)
        {
            // Comparing the written XML makes two stamps equal only when all four values match
            // exactly, in any IStamp implementation.
            return obj != null && string.Equals(GetXMLValues(), obj.GetXMLValues());
        }

        public string GetXMLValues()
        {
            StringBuilder str = new StringBuilder();
            str.Append("<Stamp>");
            str.Append(XML.ValueString("VersionNo", versionNo));
            str.Append(XML.ValueString("TS", ts));
            str.Append(XML.ValueString("UID", uid));
            str.Append(XML.ValueString("OS", os));
            str.Append("</Stamp>");
            return str.ToString();
        }

        /// <summary>
        /// Expects the parent of the Stamp element; fields are set directly, so loading raises no
        /// change notifications.
        /// </summary>
        public void SetXMLValues(XmlNode xmlNode)
        {
            xmlNode = xmlNode?.SelectSingleNode("Stamp");
            if (xmlNode == null)
                return;
            // Each value is read with string.Empty passed as the default to GetAttributes.
            versionNo = xmlNode.SelectSingleNode("VersionNo").GetAttributes("value", string.Empty);
            ts = xmlNode.SelectSingleNode("TS").GetAttributes("value", string.Empty);
            uid = xmlNode.SelectSingleNode("UID").GetAttributes("value", string.Empty);
            os = xmlNode.SelectSingleNode("OS").GetAttributes("value", string.Empty);
        }
    }
}
