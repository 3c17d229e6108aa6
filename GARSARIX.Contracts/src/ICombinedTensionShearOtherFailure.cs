/*
 * Holds the combined tension and shear check that IResults exposes as VCTSOF, with separate NBeta
 * and VBeta values, an Alpha, a Beta and a Comment.
 */
namespace GARSARIX.Contracts
{
    public interface ICombinedTensionShearOtherFailure
    {
        bool Relevant { get; set; }
        double NBeta { get; set; }
        double VBeta { get; set; }
        double Alpha { get; set; }
        double Beta { get; set; }
        string Comment { get; set; }
        bool IsFailed { get; }

        /// <summary>
        /// Clears this instance.
        /// </summary>
        void Clear();
    }
}
