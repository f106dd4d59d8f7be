namespace ObroVik.Extensions
{
	/// <summary>
	/// The host part a pane or audited window belongs to; values used to embed panes are above 0.
	/// </summary>
	public enum ObdelixItemType
	{
		OlUnknown = 0,
		OeMail = 1,
		OeFolderList = 2,
		OeContacts = 3,
		OePreviewPane = 4,
		OeOutlookBar = 5,
		PPMain = 10,
		PPDocument = 11,
		WDMain = 20,
		WDDocument = 21,
		XLMain = 30,
		XLWorkbook = 31
	}

	public enum SubclassMessages
	{
		/// <summary>
		/// WM_APP + 1: the command a receiver window gets from the framework.
		/// </summary>
		msgObdelixCommand = 0x8001
	}

	/// <summary>
	/// The host window's edge a pane is docked at.
	/// </summary>
	public enum OBDELIXWindowLayout
	{
		Unknown = -1,
		Left = 0,
		Top = 1,
		Right = 2,
		Bottom = 3
	}

	public enum OBDELIXHostVersion
	{
		vUnknown = 0,
		v2000 = 9,
		v2002 = 10,
		v2003 = 11,
		v2007 = 12,
		v2010 = 14
	}

	internal enum AuditKeyState
	{
		csReleased,
		csPressed
	}

	/// <summary>
	/// Where a key goes when a task pane has focus.
	/// </summary>
	internal enum OBDELIXKeyFilterAction
	{
		SendToObdelixForm,
		SendToHostApplication
	}
}
