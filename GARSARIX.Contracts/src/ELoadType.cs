namespace GARSARIX.Contracts
{
    /// <summary>
    /// Kind of load case; FIRE goes together with the fire load data of a design load.
    /// </summary>
    public enum ELoadType
    {
        /// <summary>
        /// Static
        /// </summary>
        STATIC,
        /// <summary>
        /// Seismic
        /// </summary>
        SEISMIC,
        /// <summary>
        /// Fatigue
        /// </summary>
        FATIGUE,
        /// <summary>
        /// Fire
        /// </summary>
        FIRE,
        /// <summary>
        /// Extraordinary
        /// </summary>
        EXTRAORDINARY,
    }
}
