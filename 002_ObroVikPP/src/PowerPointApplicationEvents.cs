using System;
using PowerPoint = Microsoft.Office.Interop.PowerPoint;

namespace ObroVik.PP
{
	/// <summary>
	/// The sink of PowerPoint's application events (joined through the interface's IID): each
	/// window activation goes to the manager.
	/// </summary>
	internal sealed class PowerPointApplicationEvents : PowerPoint.EApplication, IDisposable
	{
		private OBDELIXPowerPointTaskPanesManager manager;

		internal PowerPointApplicationEvents(OBDELIXPowerPointTaskPanesManager manager)
		{
			this.manager = manager;
		}
		public void WindowActivate(PowerPoint.Presentation Pres, PowerPoint.DocumentWindow Wn)
		{
			if (this.manager == null)
				return;
			using (PowerPointContextArgs contextArgs = new PowerPointContextArgs(this.manager, Pres, Wn))
			{
				this.manager.DoWindowActivate(contextArgs);
			}
		}
		public void Dispose()
		{
			this.manager = null;
		}
	}
}
