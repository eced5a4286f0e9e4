namespace Talmezo.Common.Licencing
{
    /// <summary>
    /// The licencing data kept in the store, passed between GetStoreContents and SetStoreContents.
    /// </summary>
    internal class DataStoreContents
    {
    }
}
