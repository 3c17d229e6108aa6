/*
 * Names the design codes that ICommon.DesignCode can be set to.
 */
namespace GARSARIX.Contracts
{
    public enum EDesignCode
    {
        EN_1992_4,
        CENTS,
    }
}
