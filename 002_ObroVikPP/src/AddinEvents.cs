/*
 * Forwards each of the four add-in module events to the PowerPoint panes manager's matching Do
 * method. Events are dropped once Dispose has cleared the manager.
 */
using System;
using ObroVik.MSO;

namespace ObroVik.PP
{
	/// <summary>
	/// The sink of the add-in module's events (joined through the interface's IID): each goes to
	/// the manager.
	/// </summary>
	internal sealed class AddinEvents : IOBDELIXAddinModuleEvents, IDisposable
	{
		/// <summary>
		/// Null after Dispose; each handler checks it, so an event arriving later does nothing.
		/// </summary>
		private OBDELIXPowerPointTaskPanesManager manager;

		internal AddinEvents(OBDELIXPowerPointTaskPanesManager manager)
		{
			this.manager = manager;
		}
		public void AddinInitialize(object sender, EventArgs e)
		{
			if (this.manager != null)
				this.manager.DoAddinInitialize(sender, e);
		}
		public void AddinStartupComplete(object sender, EventArgs e)
		{
			if (this.manager != null)
				this.manager.DoAddinStartupComplete(sender, e);
		}
		public void AddinBeginShutdown(object sender, EventArgs e)
		{
			if (this.manager != null)
				this.manager.DoAddinBeginShutdown(sender, e);
		}
		public void AddinFinalize(object sender, EventArgs e)
		{
			if (this.manager != null)
				this.manager.DoAddinFinalize(sender, e);
		}
		public void Dispose()
		{
			// Only the reference is cleared; this class does not detach itself from the event
			// source.
			this.manager = null;
		}
	}
}
