using System;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using System.Xml;
using SellaVia.Data;

namespace GARSARIX.Project
{
    /// <summary>
    /// A position as an element of the project tree: its name is the element's Text, it copies itself
    /// through its serialization and writes its values as XML.
    /// </summary>
    [Serializable]
    public abstract class StructurePosition : StructureElement
    {
        /// <summary>A deep copy, made by serializing and deserializing this position.</summary>
        public object Clone()
        {
            using (var stream = new MemoryStream())
            {
                var formatter = new BinaryFormatter();
                formatter.Serialize(stream, this);
                stream.Position = 0;
                return formatter.Deserialize(stream);
            }
        }

        public abstract string GetXMLValues();

        public abstract void SetXMLValues(XmlNode xmlNode);
    }
}
