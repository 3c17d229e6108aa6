/*
 * Holds the concrete edge check that IResults exposes as VCEF. Most quantities are arrays, beside
 * the scalars GammaMce, Dnom and Lf, an int DecisiveCase, a further scalar group from K9 to
 * Beta_Vh, A3 and an UnconservativeCase flag. Relevant, Comment, IsFailed and Clear follow the
 * pattern of the other failure interfaces.
 */
using System.Windows;

namespace GARSARIX.Contracts
{
    public interface IConcreteEdgeFailure
    {
        bool Relevant { get; set; }
        double[] Ved { get; set; }
        double[] VRkc { get; set; }

        double[] VRkc2 { get; set; }
        double[] VRkcp2 { get; set; }
        double[] VRkc0 { get; set; }
        double GammaMce { get; set; }
        double[] A_cV { get; set; }
        double[] A_cV0 { get; set; }
        double[] Alpha_v { get; set; }
        double Dnom { get; set; }
        double Lf { get; set; }
        double[] C_1 { get; set; }

        /// <summary>
        /// C1 is a separate property from C_1 above, and the two names differ only by the
        /// underscore, so check which one a change needs.
        /// </summary>
        double[] C1 { get; set; }

        double[] C2 { get; set; }
        double[] Hc { get; set; }
        double[] EcV { get; set; }
        double[] Beta_v { get; set; }
        double[] Psi_sv { get; set; }
        double[] Psi_hv { get; set; }
        double[] Psi_ecv { get; set; }
        double[] Psi_rev { get; set; }
        double[] Psi_alphav { get; set; }
        double[] Beta { get; set; }
        int DecisiveCase { get; set; }

        /// <summary>
        /// These values from K9 through Beta_Vh are scalars, unlike the arrays above.
        /// </summary>
        double K9 { get; set; }
        double VRdmin { get; set; }
        double SumVed { get; set; }
        double VRdh { get; set; }
        double VRdhM { get; set; }
        double Beta_Vh { get; set; }

        double A3 { get; set; }
        bool UnconservativeCase { get; set; }
        string Comment { get; set; }
        bool IsFailed { get; }

        /// <summary>
        /// Clears this instance.
        /// </summary>
        void Clear();

    }
}
