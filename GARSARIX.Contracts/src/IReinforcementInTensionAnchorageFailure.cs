/*
 * Holds the reinforcement-in-tension anchorage check that IResults exposes as VRTAF. It has every
 * member of IReinforcementInShearAnchorageFailure, plus Neda, NRda, DH, R and L1.
 */
namespace GARSARIX.Contracts
{
    public interface IReinforcementInTensionAnchorageFailure
    {
        bool Relevant { get; set; }
        double Neda { get; set; }
        double NRda { get; set; }
        double Fbd { get; set; }
        double Ds { get; set; }
        double DH { get; set; }
        double R { get; set; }
        double L1 { get; set; }
        double Alpha { get; set; }
        int LegNum { get; set; }
        double Beta { get; set; }
        double Lbrqd { get; set; }
        double Fyk { get; set; }
        double Asrqd { get; set; }
        double As { get; set; }
        string Comment { get; set; }
        bool LdbTooLong { get; set; }
        bool IsFailed { get; }

        void Clear();
    }
}
