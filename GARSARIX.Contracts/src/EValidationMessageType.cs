/*
 * Grades validation messages; the explicit values 1, 16 and 17 are not contiguous.
 */
namespace GARSARIX.Contracts
{
    public enum EValidationMessageType
    {
        Note = 1,
        Warning = 16,
        Error = 17,
    }
}
