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
    }
}
