namespace IFs.Data
{
    /// <summary>
    /// How a missing value is filled: left null, set to zero, or taken from the most recent or the
    /// earliest available value.
    /// </summary>
    public enum CoalescePolicy
    {
        Null = 0,
        Zero = 1,
        MostRecent = 2,
        Earliest = 3,
        /// <summary>Keys without a value are left out.</summary>
        Omit = 4,
        /// <summary>A missing value is taken from the first later year that has one.</summary>
        Auto = 5,
    }
}
