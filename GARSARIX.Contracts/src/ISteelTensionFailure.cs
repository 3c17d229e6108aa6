/*
 * Holds the steel tension check that IResults exposes as VSTF. Unlike the other failure
 * interfaces, it also has a Verification method that returns a bool.
 */
namespace GARSARIX.Contracts
{
    public interface ISteelTensionFailure
    {
        bool Relevant { get; set; }
        double Neds { get; set; }
        double NRks { get; set; }
        double GammaMs { get; set; }
        double Beta { get; set; }
        string Comment { get; set; }
        bool IsFailed { get; }

        void Clear();

        bool Verification();
    }
}
