using System.ComponentModel;
using System.Runtime.Serialization;
using GARSARIX.Contracts;
using SellaVia.Common;
using SellaVia.Data;

namespace GARSARIX.Project
{
    /// <summary>
    /// The project tree of positions. Its Root makes new positions and reads them from project files;
    /// the selected position becomes the model of the view controller. The program starts with one
    /// new position.
    /// </summary>
    internal class DataElementService : IDataElementService
    {
        private GARSARIX.Contracts.IViewController viewController;

        public DataElementService()
        {
            Root = new StructureData { CreateElement = () => new Position() };
            Root.PropertyChanged += OnRootChanged;
        }

        public StructureData Root { get; private set; }

        public string Name
        {
            get { return GetType().FullName; }
        }

        /// <summary>Adds the element to the project and selects it.</summary>
        public void Add(StructureElement element)
        {
            Root.Elements.Add(element);
            Root.SelectedElement = element;
        }

        /// <summary>Puts newElement in the place of oldElement, and selects it if oldElement was.</summary>
        public void ReplaceDataElement(StructureElement oldElement, StructureElement newElement)
        {
            Root.Elements[Root.Elements.IndexOf(oldElement)] = newElement;
            if (ReferenceEquals(Root.SelectedElement, oldElement))
                Root.SelectedElement = newElement;
        }

        public bool Constains(DataElement element)
        {
            return GetCurrentComponentElement(element) != null;
        }

        /// <summary>The element of the project that holds the given one; the project is flat, so that is the element itself.</summary>
        public StructureElement GetCurrentComponentElement(DataElement element)
        {
            var structureElement = element as StructureElement;
            return structureElement != null && Root.Elements.Contains(structureElement) ? structureElement : null;
        }

        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
            viewController = sender.GetService<GARSARIX.Contracts.IViewController>();
            if (Root.Elements.Count == 0)
                Add(Root.CreateElement());
            // The new position is no change of the user's: an untouched project is not saved on closing.
            Root.Changed = false;
        }

        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("Root", Root.ToString());
        }

        public void Dispose()
        {
            Root.PropertyChanged -= OnRootChanged;
        }

        private void OnRootChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "SelectedElement" && viewController != null)
                viewController.Model = Root.SelectedElement as IModel;
        }
    }

    public class DataElementServiceFactory : IServiceFactory
    {
        /// <summary>
        /// Every call returns a separate service instance.
        /// </summary>
        public SellaVia.Common.IService CreateService()
        {
            return new DataElementService();
        }
    }
}
