/*
 * Keeps a tree of structure elements under Root and lets callers add or replace an element, test a
 * DataElement and find its current component element. Selection handling and serialization come
 * from its base interfaces.
 */
namespace GARSARIX.Contracts
{
    using SellaVia.Common;
    using SellaVia.Data;
    using GARSARIX.Contracts;
    using System.Runtime.Serialization;


    public interface IDataElementService : IService, IDataSelectedElementHandling, ISerializable
    {
        void ReplaceDataElement(StructureElement oldElement, StructureElement newElement);

        void Add(StructureElement element);

        bool Constains(DataElement element);

        StructureElement GetCurrentComponentElement(DataElement element);

        StructureData Root { get; }
    }
}
