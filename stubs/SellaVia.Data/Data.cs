// Stand-in for the maker's SellaVia.Data library (not available): the XML value contract and the
// data tree of a project, with only the members GARSARIX uses.
using System;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Security;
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

    /// <summary>
    /// The root of the data tree of a project: its elements, the selected one, and the project file,
    /// which holds each element's XML under the name of its class with its Text as attribute.
    /// Changed tells whether elements were added, removed or changed since the last Clear, Load or
    /// Save.
    /// </summary>
    public class StructureData : StructureElement, INotifyPropertyChanged
    {
        private DataElement selectedElement;

        public StructureData()
        {
            Elements.CollectionChanged += OnElementsChanged;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>Creates a new element of this project; the program sets it, Load uses it.</summary>
        public Func<StructureElement> CreateElement { get; set; }

        public ObservableCollection<StructureElement> Elements { get; } = new ObservableCollection<StructureElement>();

        public DataElement SelectedElement
        {
            get { return selectedElement; }
            set
            {
                if (ReferenceEquals(value, selectedElement))
                    return;
                selectedElement = value;
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("SelectedElement"));
            }
        }

        public bool Changed { get; set; }

        public void Clear()
        {
            SelectedElement = null;
            while (Elements.Count > 0)
                Elements.RemoveAt(Elements.Count - 1);
            Changed = false;
        }

        /// <summary>The element's values as one XML element named after its class.</summary>
        public string GetDataXML(IDataXMLValues values)
        {
            string name = values.GetType().Name;
            var element = values as DataElement;
            string text = element == null ? "" : " Text=\"" + SecurityElement.Escape(element.Text) + "\"";
            return "<" + name + text + ">" + values.GetXMLValues() + "</" + name + ">";
        }

        /// <summary>The project as the XML that Save writes.</summary>
        public override string ToString()
        {
            return "<Project>" + string.Concat(Elements.OfType<IDataXMLValues>().Select(GetDataXML)) + "</Project>";
        }

        public void Save(string fileName)
        {
            File.WriteAllText(fileName, ToString());
            Changed = false;
        }

        /// <summary>
        /// Replaces the elements with those of the file, each made by CreateElement, and selects the
        /// first. A file that cannot be read leaves the project as it was.
        /// </summary>
        public void Load(string fileName)
        {
            var document = new XmlDocument();
            document.Load(fileName);
            var loaded = document.DocumentElement.ChildNodes.OfType<XmlElement>().Select(node =>
            {
                StructureElement element = CreateElement();
                element.Text = node.GetAttribute("Text");
                (element as IDataXMLValues)?.SetXMLValues(node);
                return element;
            }).ToList();
            Clear();
            loaded.ForEach(Elements.Add);
            SelectedElement = Elements.FirstOrDefault();
            Changed = false;
        }

        /// <summary>Saves the project to a restoration file in the temporary folder and returns its name.</summary>
        public string SaveRestoration()
        {
            string fileName = Path.Combine(Path.GetTempPath(), "SellaVia.Data.Restoration.xml");
            File.WriteAllText(fileName, ToString());
            return fileName;
        }

        /// <summary>Loads a restoration file; the project is not bound to a file, so it counts as changed.</summary>
        public void LoadRestoration(string fileName)
        {
            Load(fileName);
            Changed = true;
        }

        private void OnElementsChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            foreach (var element in (e.OldItems ?? new object[0]).OfType<INotifyPropertyChanged>())
                element.PropertyChanged -= OnElementChanged;
            foreach (var element in (e.NewItems ?? new object[0]).OfType<INotifyPropertyChanged>())
                element.PropertyChanged += OnElementChanged;
            Changed = true;
        }

        private void OnElementChanged(object sender, PropertyChangedEventArgs e)
        {
            Changed = true;
        }
    }
}
