// Stand-in for the maker's SellaVia.Data library (not available): the XML value contract and the
// data tree of a project, with only the members GARSARIX uses.
using System.Xml;

namespace SellaVia.Data
{
    /// <summary>An object that writes its values as XML and reads them back.</summary>
    public interface IDataXMLValues
    {
        string GetXMLValues();

        void SetXMLValues(XmlNode node);
    }

    /// <summary>Handling of the selected element of the data tree.</summary>
    public interface IDataSelectedElementHandling
    {
    }

    /// <summary>An element of the data tree; Text is the name it is shown and saved under.</summary>
    public class DataElement
    {
        public string Text { get; set; } = string.Empty;
    }

    /// <summary>An element of the data tree that holds structure data.</summary>
    public class StructureElement : DataElement
    {
    }

    /// <summary>The root of the data tree of a project.</summary>
    public class StructureData : StructureElement
    {
    }
}
