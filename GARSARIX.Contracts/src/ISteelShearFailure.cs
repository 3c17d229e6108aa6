/*
 * Holds the steel shear check that IResults exposes as VSSF. It pairs VRks with GammaMs and,
 * separately, VRks_nolever with GammaMs_nolever, beside Lever, MRks0, MRks, Neds, Nrds and AlphaM.
 */
namespace GARSARIX.Contracts
{
    public interface ISteelShearFailure
    {
        bool Relevant { get; set; }
        double Lever { get; set; }
        double Veds { get; set; }
        double VRks { get; set; }
        double VRks_nolever { get; set; }
        double MRks0 { get; set; }
        double MRks { get; set; }
        double Neds { get; set; }
        double Nrds { get; set; }
        double AlphaM { get; set; }
        double GammaMs { get; set; }
        double GammaMs_nolever { get; set; }
        double Beta { get; set; }
        string Comment { get; set; }
        bool IsFailed { get; }

        void Clear();

    }
}
