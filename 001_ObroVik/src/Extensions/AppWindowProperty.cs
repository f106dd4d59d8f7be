using System;

namespace ObroVik.Extensions
{
	public enum OBDELIXInternalRegionBorderStyle
	{
		ScpsbNone = 0,
		FixedSingle = 1
	}

	/// <summary>
	/// Where and how a task pane is embedded in the host: the host and target windows, item type,
	/// layout (an OBDELIXWindowLayout value) and the region's look.
	/// </summary>
	public class AppWindowProperty
	{
		public IntPtr HostHandle;
		public IntPtr WindowHandle;
		public IntPtr ReceiverHandle;
		public int ItemType;
		public int Offset;
		public int Layout;
		public int ContainerType;
		public int HostVersion;
		public int Splitter;
		public bool AlwaysShowHeader;
		public bool CloseButton;
		public bool SplitterButton;
		public OBDELIXInternalRegionBorderStyle RegionBorder;
		public string Caption;
	}
}
