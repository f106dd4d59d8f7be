using System;

namespace ObroVik.PP
{
	/// <summary>
	/// The presentation and document window a pane is shown for, and PowerPoint's main window
	/// (HostHandle) that holds them. Without a presentation and window, the active ones are meant.
	/// </summary>
	internal sealed class PowerPointContextArgs : IDisposable
	{
		private object presentation;
		private object window;
		private IntPtr hostHandle;

		internal PowerPointContextArgs(OBDELIXPowerPointTaskPanesManager manager) : this(manager, null, null)
		{
		}
		internal PowerPointContextArgs(OBDELIXPowerPointTaskPanesManager manager, object presentation, object window)
		{
			this.presentation = presentation;
			this.window = window;
			this.hostHandle = manager == null ? IntPtr.Zero : manager.HostHandle;
		}
		internal IntPtr HostHandle
		{
			get { return this.hostHandle; }
		}
		internal object Presentation
		{
			get { return this.presentation; }
		}
		internal object Window
		{
			get { return this.window; }
		}
		public void Dispose()
		{
			this.presentation = null;
			this.window = null;
		}
	}
}
