/*
 * Holds plain inventory data: stock items built through chained constructors, and batches that
 * gather entries in an untyped list.
 */
using System.Collections;

namespace Interop
{
	public class StockItem
	{
		public string Label;
		public ItemKind Kind;
		public bool IsActive;
		public int Quantity;
		public int Threshold;
		public string Code;

		public StockItem(string label, ItemKind kind, bool isActive, int quantity, int threshold, string code)
		{
			Label = label;
			Kind = kind;
			IsActive = isActive;
			Quantity = quantity;
			Threshold = threshold;
			Code = code;
		}

		/// <summary>
		/// Chains to the full constructor with threshold zero and an empty code; the three-argument
		/// form below adds quantity zero through this one.
		/// </summary>
		public StockItem(string label, ItemKind kind, bool isActive, int quantity) :
			this(label, kind, isActive, quantity, 0, "")
		{ }

		public StockItem(string label, ItemKind kind, bool isActive) :
			this(label, kind, isActive, 0)
		{ }
	}

	public class ItemBatch
	{
		public bool IsOpen;
		public bool IsReadOnly;
		public int Count;
		/// <summary>
		/// Created with each batch, so Entries starts empty rather than null; entries come back as
		/// object and need a cast.
		/// </summary>
		public System.Collections.ArrayList Entries = new System.Collections.ArrayList();

		public ItemBatch()
		{
			IsOpen = false;
		}
	}
}
