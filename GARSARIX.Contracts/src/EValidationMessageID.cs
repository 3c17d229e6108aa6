/*
 * Identifies each kind of validation message passed, with a message type and text, to
 * IResults.AddMsg and RemoveMsg. Values are implicit and run from zero in declaration order, so
 * inserting a member renumbers every member after it.
 */
namespace GARSARIX.Contracts
{
    public enum EValidationMessageID
    {
        UNEXPETED,
        MINCOVER,
        MINTHICK,
        MINC1,
        MINC2,
        MINC3,
        MINC4,
        MINS1,
        MINS2,
        MINR1,
        MINR2,
        FILLHOLES,
        VCEF_UNSAVECASE,
        SYM8GROUP,
        INVALIDMZ,
        INVALIDMXY,
        INVALIDSTANDOFFMXY,
        STANDOFFHINTREPORT,
        STANDOFFHINTUI,
        CRACKEDFIRE,
        MINTHICKSPLIT,
        FIREMORTAL,
        NOEQUILIBRIUM,
        RGTC,
        MINLb,
        SUPREFIRE,
        INVALIDFYK,
        VRTAF_LBD,
        VRSAF_LBD,
        FIREHALFHEF,
        STOPPEDCALCULATIONS,
    }
}
