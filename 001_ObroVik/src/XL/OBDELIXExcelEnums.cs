using System;

namespace ObroVik.XL {
	/// <summary>
	/// The side of the Excel window a pane is embedded at. OfficeMsoCTPDockPositionLeft is the
	/// name the designer writes for Left and has the same value. The values are those of
	/// OBDELIXWindowLayout.
	/// </summary>
	public enum OBDELIXExcelTaskPanePosition {
		Unknown = -1,
		Left = 0,
		Top = 1,
		Right = 2,
		Bottom = 3,
		OfficeMsoCTPDockPositionLeft = Left
	}

	/// <summary>
	/// Flags of the sides a pane may be dragged to; Unknown (0) allows none.
	/// </summary>
	[Flags]
	public enum OBDELIXExcelAllowedDropPositions {
		Unknown = 0,
		Left = 1,
		Top = 2,
		Right = 4,
		Bottom = 8,
		ExcelMsoDockLeft = Left
	}

	public enum OBDELIXExcelSplitter {
		None = 0,
		Standard = 1
	}
}
