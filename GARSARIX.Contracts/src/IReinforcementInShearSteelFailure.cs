/*
 * Holds the reinforcement-in-shear steel check that IResults exposes as VRSSF, with VEd, NEdre,
 * NRkre, GammaMsre, Ds, C1, Fyk, k6 and Beta as doubles and LegNum and Edge as ints.
 */
namespace GARSARIX.Contracts
{
    public interface IReinforcementInShearSteelFailure
    {
        bool Relevant { get; set; }
        double VEd { get; set; }
        double NEdre { get; set; }
        double NRkre { get; set; }
        double GammaMsre { get; set; }
        double Ds { get; set; }
        double C1 { get; set; }
        double Fyk { get; set; }
        int LegNum { get; set; }
        double k6 { get; set; }
        int Edge { get; set; }
        double Beta { get; set; }
        string Comment { get; set; }
        bool IsFailed { get; }

        void Clear();
    }
}
