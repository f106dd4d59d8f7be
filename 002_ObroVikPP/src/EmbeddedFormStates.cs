namespace ObroVik.PP
{
	/// <summary>
	/// Which pane instance GetCurrentTaskPaneInstance looks for: a visible one, or a visible one
	/// that has the focus.
	/// </summary>
	internal enum EmbeddedFormStates
	{
		Visible,
		Active
	}
}
