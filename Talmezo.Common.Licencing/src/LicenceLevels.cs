namespace Talmezo.Common.Licencing
{
    /// <summary>
    /// The level of licence the software runs under.
    /// </summary>
    public enum LicenceLevels
    {
        None = 0,
        Full = 1
    }
}
