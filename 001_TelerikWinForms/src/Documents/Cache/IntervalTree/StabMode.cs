namespace Telerik.WinForms.Documents.Cache.IntervalTree
{
	/// <summary>
	/// Which intervals a stab query returns: those that contain the point, or only those whose start and end
	/// both lie inside the queried range.
	/// </summary>
	public enum StabMode
	{
		Contains,
		ContainsStartAndEnd,
	}
}
