/*
 * A read-only message entry with an int ID, a type and text.
 */
namespace GARSARIX.Contracts
{
    public interface IValidationMessage 
    {
        int ID { get; }
        EValidationMessageType Type { get; }
        string Message { get; }
    }
}
