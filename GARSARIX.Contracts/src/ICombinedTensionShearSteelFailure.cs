/*
 * Has the same members as ICombinedTensionShearOtherFailure, held separately and exposed by
 * IResults as VCTSSF.
 */
namespace GARSARIX.Contracts
{
    public interface ICombinedTensionShearSteelFailure
    {
        bool Relevant { get; set; }
        double NBeta { get; set; }
        double VBeta { get; set; }
        double Alpha { get; set; }
        double Beta { get; set; }
        string Comment { get; set; }
        bool IsFailed { get; }

        void Clear();
    }
}
