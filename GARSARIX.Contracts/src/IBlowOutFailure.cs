/*
 * Holds the blow-out failure check that IResults exposes as VBOF. Most quantities are arrays,
 * beside a single GammaMc, a Relevant switch, a Comment and a read-only IsFailed, and Clear resets
 * the instance.
 */
namespace GARSARIX.Contracts
{
    public interface IBlowOutFailure
    {
        bool Relevant { get; set; }
        double[] Nedcb { get; set; }
        double[] NRkcb { get; set; }
        double[] NRkcb0 { get; set; }
        double GammaMc { get; set; }
        double[] A_cN { get; set; }
        double[] A_cN0 { get; set; }
        double[] Psi_snb { get; set; }
        double[] Psi_gnb { get; set; }
        double[] Psi_ecnb { get; set; }
        double[] Psi_ucrn { get; set; }
        double[] Beta { get; set; }
        string Comment { get; set; }
        bool IsFailed { get; }

        /// <summary>
        /// Clears this instance.
        /// </summary>
        void Clear();
    }
}
