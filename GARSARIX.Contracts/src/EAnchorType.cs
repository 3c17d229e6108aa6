namespace GARSARIX.Contracts
{
    using System.Windows;

    /// <summary>
    /// defines anchor type
    /// </summary>
    public enum EAnchorType
    {
        /// <summary>
        /// none
        /// </summary>
        None,
        /// <summary>
        /// TFIXX_GV
        /// </summary>
        TFIXX_GV,
        /// <summary>
        /// TFIXX_A4
        /// </summary>
        TFIXX_A4,
        /// <summary>
        /// TWS_GV
        /// </summary>
        TWS_GV,
        /// <summary>
        /// BOLT_1988_GV
        /// </summary>
        BOLT_1988_GV,
        /// <summary>
        /// BOLT_1988_FV
        /// </summary>
        BOLT_1988_FV,
        /// <summary>
        /// BOLT_1988_A4_80
        /// </summary>
        BOLT_1988_A4_80,
        /// <summary>
        /// BOLT_1988_A4_80_BOLT_A4
        /// </summary>
        BOLT_1988_A4_80_BOLT_A4,
        /// <summary>
        /// BOLT_1985_GV
        /// </summary>
        BOLT_1985_GV,
        /// <summary>
        /// PLATE_1980_GV
        /// </summary>
        PLATE_1980_GV,
        /// <summary>
        /// PLATE_1980_FV
        /// </summary>
        PLATE_1980_FV,
        /// <summary>
        /// PLATE_1980_A4_80
        /// </summary>
        PLATE_1980_A4_80,
        /// <summary>
        /// BOLT_1988_A4_50
        /// </summary>
        BOLT_1988_A4_50,
        /// <summary>
        /// Last real anchor type; new types go before Max.
        /// </summary>
        HAB_H,
        /// <summary>
        /// HALFENi_SPIEG_MESSING
        /// </summary>
        HALFENi_SPIEG_MESSING,
        /// <summary>
        /// HALFENi_GLATT_MESSING
        /// </summary>
        HALFENi_GLATT_MESSING,
        /// <summary>
        /// HALFENi_GEWEIT_MESSING
        /// </summary>
        HALFENi_GEWEIT_MESSING,
        /// <summary>
        /// HexagonScrew
        /// </summary>
        HexagonScrew,
        /// <summary>
        /// Injection
        /// </summary>
        Injection,
        /// <summary>
        /// BoltWithWasher
        /// </summary>
        BoltWithWasher,
        /// <summary>
        /// Max index plus one
        /// </summary>
        Max
    }
}
