/*
 * Holds the concrete cone check that IResults exposes as VCCF, with Nedc, NRkc0, NRkc and GammaMc,
 * the A_cN pair, C_crN, S_crN, Cmin, Hef, EcN, K_cr, the Psi factors and Beta. Unlike
 * IBlowOutFailure, every value is a scalar.
 */
namespace GARSARIX.Contracts
{
    public interface IConcreteConeFailure
    {
        bool Relevant { get; set; }
        double Nedc { get; set; }
        double NRkc0 { get; set; }
        double NRkc { get; set; }
        double GammaMc { get; set; }
        double A_cN { get; set; }
        double A_cN0 { get; set; }
        double C_crN { get; set; }
        double S_crN { get; set; }
        double Cmin { get; set; }
        double Psi_sn { get; set; }
        double Hef { get; set; }
        double Psi_ren { get; set; }
        double EcN { get; set; }
        double Psi_ecn { get; set; }
        double K_cr { get; set; }
        double Psi_mn { get; set; }
        double Beta { get; set; }
        string Comment { get; set; }
        bool IsFailed { get; }

        void Clear();

    }
}
