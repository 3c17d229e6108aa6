/*
 * Fire durations that IFireLoad.Duration can take, numbered from zero upward.
 */
namespace GARSARIX.Contracts
{
    public enum FireDuration
    {
        R30,
        R60,
        R90,
        R120,
    }
}
