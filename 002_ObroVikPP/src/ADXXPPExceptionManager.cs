using System;
using ObroVik.Extensions;

namespace ObroVik.PP
{
	/// <summary>
	/// Sends the framework's errors to the PowerPoint panes manager (its OBDELIXError event).
	/// </summary>
	internal sealed class ADXXPPExceptionManager : ExceptionManager
	{
		private OBDELIXPowerPointTaskPanesManager manager;

		internal ADXXPPExceptionManager(OBDELIXPowerPointTaskPanesManager manager)
		{
			this.manager = manager;
		}
		protected override void HandleError(Exception e, object sender, string whereHappened)
		{
			if (this.manager != null)
				this.manager.DoProcessError(e, sender, whereHappened);
			else
				OBDELIXExceptionManager.DoError(e, sender, whereHappened);
		}
		public override void Dispose()
		{
			this.manager = null;
		}
	}
}
