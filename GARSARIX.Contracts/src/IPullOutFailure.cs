/*
 * Holds the pull-out check, exposed as VPOF, with scalar Nedp, NRkp, GammaMp, Psi_c and Beta
 * values.
 */
namespace GARSARIX.Contracts
{
    public interface IPullOutFailure
    {
        bool Relevant { get; set; }
        double Nedp { get; set; }
        double NRkp { get; set; }
        double GammaMp { get; set; }
        double Psi_c { get; set; }
        double Beta { get; set; }
        string Comment { get; set; }
        bool IsFailed { get; }

        void Clear();
    }
}
