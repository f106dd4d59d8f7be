/*
 * Declares the delegate types for a PowerPoint pane's events; each takes the sender and an
 * event-args type of its own.
 */
namespace ObroVik.PP
{
	/// <summary>
	/// The before-show, after-show and after-hide delegates each take their own args type.
	/// </summary>
	public delegate void OBDELIXBeforeTaskPaneShowEventHandler(object sender, OBDELIXBeforeTaskPaneShowEventArgs e);
	public delegate void OBDELIXAfterTaskPaneShowEventHandler(object sender, OBDELIXAfterTaskPaneShowEventArgs e);
	public delegate void OBDELIXAfterTaskPaneHideEventHandler(object sender, OBDELIXAfterTaskPaneHideEventArgs e);
	public delegate void OBDELIXEnterEventHandler(object sender, OBDELIXEnterEventArgs e);
	public delegate void OBDELIXLeaveEventHandler(object sender, OBDELIXLeaveEventArgs e);
	/// <summary>
	/// The post-message, enter, leave and close-button delegates each take their own args type too.
	/// </summary>
	public delegate void OBDELIXPostMessageReceivedEventHandler(object sender, OBDELIXPostMessageReceivedEventArgs e);
	public delegate void OBDELIXCloseButtonClickEventHandler(object sender, OBDELIXCloseButtonClickEventArgs e);
}
