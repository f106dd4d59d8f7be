namespace ObroVik.Extensions
{
	/// <summary>
	/// The region a pane is embedded in; it keeps the region's state, which stays ssUnknown until
	/// the pane is first shown or a state is set.
	/// </summary>
	internal class ObdelixFormRegion
	{
		private OBDELIXForm fForm;
		private ObdelixInternalRegionState fState = ObdelixInternalRegionState.ssUnknown;

		internal ObdelixFormRegion(OBDELIXForm form)
		{
			fForm = form;
		}
		internal ObdelixInternalRegionState State
		{
			get { return fState; }
			set { fState = value; }
		}
	}
}
