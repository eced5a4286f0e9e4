namespace Talmezo.Common.Licencing
{
    /// <summary>
    /// A key that can tell whether it is valid.
    /// </summary>
    internal interface IKey
    {
        /// <summary>
        /// Gets a value indicating whether the key is valid.
        /// </summary>
        bool IsKeyValid { get; }
    }
}
