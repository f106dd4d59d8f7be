using System;

namespace ObroVik.Extensions
{
	/// <summary>
	/// Routes errors caught in the framework to the installed manager (a task-pane manager installs one),
	/// or to the default handling when none is installed.
	/// </summary>
	internal abstract class ExceptionManager : IDisposable
	{
		public static ExceptionManager Instance;

		public static void ProcessError(Exception e, object sender, string whereHappened)
		{
			ExceptionManager manager = Instance;
			if (manager != null)
				manager.HandleError(e, sender, whereHappened);
			else
				OBDELIXExceptionManager.DoError(e, sender, whereHappened);
		}

		protected abstract void HandleError(Exception e, object sender, string whereHappened);

		public virtual void Dispose()
		{
		}
	}

	/// <summary>
	/// The default error handling: the error is logged with where it happened.
	/// </summary>
	internal static class OBDELIXExceptionManager
	{
		public static void DoError(Exception e, object sender, string whereHappened)
		{
			Log.AddException(whereHappened + ": " + e.Message,
				(sender == null ? string.Empty : sender.GetType().FullName + Environment.NewLine) + e.StackTrace);
		}
	}
}
