namespace ObroVik.MSO
{
	/// <summary>
	/// Hosts an add-in supports; flags.
	/// </summary>
	[System.Flags]
	public enum OBDELIXOfficeHostApp
	{
		ohaExcel = 1,
		ohaWord = 2,
		ohaPowerPoint = 8
	}

	/// <summary>
	/// The Office ribbons a ribbon control appears on; flags.
	/// </summary>
	[System.Flags]
	public enum OBDELIXRibbons
	{
		ExcelWorkbook = 0x80000,
		PowerPointPresentation = 0x100000,
		WordDocument = 0x400000
	}

	public enum OBDELIXRibbonXControlSize
	{
		Regular = 0,
		Large = 1
	}

	// The command-bar enums have Office's values, so they convert to Office's types by number.
	public enum OBDELIXMsoBarPosition
	{
		msoBarFloating = 4
	}

	[System.Flags]
	public enum OBDELIXMsoBarProtection
	{
		msoBarNoProtection = 0,
		msoBarNoChangeVisible = 8
	}

	public enum OBDELIXMsoButtonState
	{
		msoButtonUp = 0,
		msoButtonMixed = 2
	}

	public enum OBDELIXMsoButtonStyle
	{
		msoButtonAutomatic = 0,
		msoButtonIconAndCaption = 3,
		msoButtonIconAndWrapCaption = 7
	}

	public enum OBDELIXMsoCommandBarButtonHyperlinkType
	{
		msoCommandBarButtonHyperlinkNone = 0,
		msoCommandBarButtonHyperlinkInsertPicture = 2
	}

	/// <summary>
	/// The Outlook item type a command-bar button acts on.
	/// </summary>
	public enum ADXOLItemTypeAction
	{
		None = 0,
		olNote = 5
	}
}
