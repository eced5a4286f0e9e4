namespace Talmezo.Common
{
	/// <summary>
	/// Delegate wrapper.
	/// </summary>
	public delegate void VoidDelegate();

	/// <summary>
	/// Delegate wrapper.
	/// </summary>
	public delegate void VoidDelegateWithState(object state);
}
