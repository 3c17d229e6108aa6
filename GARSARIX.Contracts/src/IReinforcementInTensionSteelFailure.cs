/*
 * Holds the reinforcement-in-tension steel check that IResults exposes as VRTSF, with Nedre,
 * NRkre, GammaMsre, Ds, As, Fyk, an int LegNum and Beta.
 */
namespace GARSARIX.Contracts
{
    public interface IReinforcementInTensionSteelFailure
    {
        bool Relevant { get; set; }
        double Nedre { get; set; }
        double NRkre { get; set; }
        double GammaMsre { get; set; }
        double Ds { get; set; }
        double As { get; set; }
        double Fyk { get; set; }
        int LegNum { get; set; }
        double Beta { get; set; }
        string Comment { get; set; }
        bool IsFailed { get; }

        void Clear();

    }
}
