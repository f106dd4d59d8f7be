namespace ObroVik.Extensions
{
	/// <summary>
	/// The edge of an app window a dragged pane can be dropped on.
	/// </summary>
	internal enum DragWindowLayouts
	{
		Left = 1,
		Top = 2,
		Right = 3,
		Bottom = 4
	}
}
