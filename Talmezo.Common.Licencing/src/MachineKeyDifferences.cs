namespace Talmezo.Common.Licencing
{
    /// <summary>
    /// How far one machine key differs from another.
    /// </summary>
    internal enum MachineKeyDifferences
    {
        Major
    }
}
