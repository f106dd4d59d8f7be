namespace ObroVik.Extensions
{
	/// <summary>
	/// The state of the region a pane is embedded in; ssUnknown until a state is set. The other
	/// values equal those of the hosts' public region-state enums, which cast to and from it.
	/// </summary>
	internal enum ObdelixInternalRegionState
	{
		ssUnknown = 0,
		ssHidden = 1,
		ssMinimized = 2,
		ssNormal = 3
	}
}
