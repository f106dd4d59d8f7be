using System;

namespace ObroVik.Extensions
{
	/// <summary>
	/// One drop target offered by a pane: an edge of an app window.
	/// </summary>
	internal struct ObdelixDragItemParams
	{
		public bool Disabled;
		public DragWindowLayouts DragLayout;
		public ObdelixItemType ItemType;
		public IntPtr ItemHandle;
		public IntPtr Reserved;
	}
}
