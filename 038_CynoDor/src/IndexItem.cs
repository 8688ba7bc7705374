/// <summary>
/// Pairs a short index with an int pointer and sorts items by the index alone.
/// </summary>
internal struct IndexItem : System.IComparable<IndexItem>
{
	#region  Fields 

	private int _IndexPointer;
	internal short Index;
	#endregion

	#region  Properties 

	internal int IndexPointer
	{
		get
		{
			return _IndexPointer;
		}
		set
		{
			_IndexPointer = value;
		}
	}
	#endregion
	#region  IComparable<IndexItem> Members 
	public int CompareTo(IndexItem other)
	{
		// The shorts widen to int, so the difference cannot overflow; 3 minus 5 gives -2.
		return Index - other.Index;
	}
	#endregion
}
