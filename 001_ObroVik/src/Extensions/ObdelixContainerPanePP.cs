namespace ObroVik.Extensions
{
	/// <summary>
	/// The PowerPoint pane's part of the container that holds it.
	/// </summary>
	internal class ObdelixContainerPanePP
	{
		private ObdelixContainer fContainer;

		internal ObdelixContainerPanePP(ObdelixContainer container)
		{
			fContainer = container;
		}
	}
}
