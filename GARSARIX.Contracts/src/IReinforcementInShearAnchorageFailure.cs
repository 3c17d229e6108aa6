/*
 * Holds the reinforcement-in-shear anchorage check that IResults exposes as VRSAF, with Fbd, Ds,
 * Alpha, Lbrqd, Fyk, Asrqd, As, an int LegNum and an LdbTooLong flag.
 */
namespace GARSARIX.Contracts
{
    public interface IReinforcementInShearAnchorageFailure
    {
        bool Relevant { get; set; }
        double Fbd { get; set; }
        double Ds { get; set; }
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
