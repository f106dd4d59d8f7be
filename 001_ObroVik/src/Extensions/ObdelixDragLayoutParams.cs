using System;

namespace ObroVik.Extensions
{
	/// <summary>
	/// The layout a pane is dragged over; the pane fills in Disabled and LayoutSize.
	/// </summary>
	internal struct ObdelixDragLayoutParams
	{
		public ObdelixItemType ItemType;
		public OBDELIXWindowLayout Layout;
		public IntPtr AppHandle;
		public bool Disabled;
		public int LayoutSize;
	}
}
