/*
 * Holds the splitting check that IResults exposes as VSPF, with Nedsp, NRksp, NRk0, GammaMsp, the
 * A_cN pair, Hef, C_crsp, S_crsp, four Psi factors and Beta.
 */
namespace GARSARIX.Contracts
{
    public interface ISplittingFailure
    {
        bool Relevant { get; set; }
        double Nedsp { get; set; }
        double NRksp { get; set; }
        double NRk0 { get; set; }
        double GammaMsp { get; set; }
        double A_cN { get; set; }
        double A_cN0 { get; set; }
        double Hef { get; set; }
        double C_crsp { get; set; }
        double S_crsp { get; set; }
        double Psi_sn { get; set; }
        double Psi_ren { get; set; }
        double Psi_ecn { get; set; }
        double Psi_hsp { get; set; }
        double Beta { get; set; }
        string Comment { get; set; }
        bool IsFailed { get; }

        void Clear();
    }
}
