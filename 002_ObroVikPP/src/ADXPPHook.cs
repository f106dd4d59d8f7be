using System;

namespace ObroVik.PP
{
	/// <summary>
	/// PowerPoint's window hook of the manager, for the PowerPoint version given.
	/// </summary>
	internal sealed class ADXPPHook : IDisposable
	{
		private int hostVersion;

		internal ADXPPHook(int hostVersion)
		{
			this.hostVersion = hostVersion;
		}
		public void Dispose()
		{
		}
	}
}
