using System;

namespace ObroVik.WD {
	/// <summary>
	/// The side of the Word window a pane is embedded at. MsoCTPDockPositionLeft is the name the
	/// designer writes for Left and has the same value.
	/// </summary>
	public enum OBDELIXWordTaskPanePosition {
		Unknown = -1,
		Left = 0,
		Top = 1,
		Right = 2,
		Bottom = 3,
		MsoCTPDockPositionLeft = Left
	}

	/// <summary>
	/// Flags of the sides a pane may be dragged to; Unknown (0) allows none.
	/// </summary>
	[Flags]
	public enum OBDELIXWordAllowedDropPositions {
		Unknown = 0,
		Left = 1,
		Top = 2,
		Right = 4,
		Bottom = 8,
		MsoCTPDockPositionLeft = Left
	}

	public enum OBDELIXWordSplitter {
		None = 0,
		Standard = 1
	}

	/// <summary>
	/// The state of the region a pane is embedded in; the values cast to and from the framework's
	/// internal region state.
	/// </summary>
	public enum OBDELIXRegionState {
		Hidden = 1,
		Minimized = 2,
		Normal = 3
	}

	public enum OBDELIXRegionBorderStyle {
		None = 0,
		FixedSingle = 1
	}
}
