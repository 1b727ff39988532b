namespace Interop
{
	/// <summary>
	/// The kind a StockItem is given. No file names a member, so none is declared; a kind is its
	/// number.
	/// </summary>
	public enum ItemKind
	{
	}
}
