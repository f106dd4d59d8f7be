namespace ObroVik.PP
{
	/// <summary>
	/// PowerPoint's version number: 9 (2000) to 14 (2010).
	/// </summary>
	public enum OBDELIXPowerPointVersion
	{
		vUnknown = 0,
		v2000 = 9,
		v2002 = 10,
		v2003 = 11,
		v2007 = 12,
		v2010 = 14
	}

	/// <summary>
	/// The edge of the PowerPoint window a pane is docked at; the values are those of
	/// ObroVik.Extensions.OBDELIXWindowLayout.
	/// </summary>
	public enum OBDELIXPowerPointTaskPanePosition
	{
		Unknown = -1,
		Left = 0,
		Top = 1,
		Right = 2,
		Bottom = 3,
		OfficeMsoCTPDockPositionLeft = Left
	}

	/// <summary>
	/// The edges a pane may be dragged to.
	/// </summary>
	[System.Flags]
	public enum OBDELIXPowerPointAllowedDropPositions
	{
		Unknown = 0,
		Left = 1,
		Top = 2,
		Right = 4,
		Bottom = 8,
		PpMsoCTPDockPositionLeft = Left
	}

	public enum OBDELIXPowerPointSplitter
	{
		None = 0,
		Standard = 1
	}

	/// <summary>
	/// The values are those of ObroVik.Extensions.ObdelixInternalRegionState.
	/// </summary>
	public enum OBDELIXRegionState
	{
		Hidden = 1,
		Minimized = 2,
		Normal = 3
	}

	/// <summary>
	/// The values are those of ObroVik.Extensions.OBDELIXInternalRegionBorderStyle.
	/// </summary>
	public enum OBDELIXRegionBorderStyle
	{
		ScpsbNone = 0,
		FixedSingle = 1
	}
}
