using System;

namespace ObroVik.WD {
	/// <summary>
	/// The side of the Word window a pane is embedded at. MsoCTPDockPositionLeft is the name the
	/// designer writes for Left and has the same value.
	/// </summary>
	public enum OBDELIXWordTaskPanePosition {
		Left = 0,
		Top = 1,
		Right = 2,
		Bottom = 3,
		Unknown = 4,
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

	public enum OBDELIXRegionState {
		Normal = 0,
		Minimized = 1,
		Hidden = 2
	}

	public enum OBDELIXRegionBorderStyle {
		None = 0,
		FixedSingle = 1
	}

	public enum OBDELIXWordVersion {
		vUnknown = 0,
		v2000 = 9,
		v2002 = 10,
		v2003 = 11,
		v2007 = 12,
		v2010 = 14
	}
}
