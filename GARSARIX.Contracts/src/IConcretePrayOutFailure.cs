/*
 * Holds the concrete PrayOut check that IResults exposes as VCPF, with Vedcp, VRkcp, GammaMcp,
 * NRkc, K3, the Evc and Psi_evc pairs, Beta, Comment and IsFailed.
 */
namespace GARSARIX.Contracts
{
    public interface IConcretePrayOutFailure
    {
        bool Relevant { get; set; }
        double Vedcp { get; set; }
        double VRkcp { get; set; }
        double GammaMcp { get; set; }
        double NRkc { get; set; }
        double K3 { get; set; }
        double Evc1 { get; set; }
        double Evc2 { get; set; }
        double Psi_evc1 { get; set; }
        double Psi_evc2 { get; set; }
        double Beta { get; set; }
        string Comment { get; set; }
        bool IsFailed { get; }

        void Clear();


        /// <summary>
        /// These members share names with IConcreteConeFailure but belong to this interface and are
        /// set apart from the cone check.
        /// </summary>
        double NRkc0 { get; set; }
        double A_cN { get; set; }
        double A_cN0 { get; set; }
        double C_crN { get; set; }
        double S_crN { get; set; }
        double Cmin { get; set; }
        double Psi_sn { get; set; }

        double Psi_ren { get; set; }

        double Hef { get; set; }
    }
}
