using System;
using ObroVik.Extensions;

namespace ObroVik.WD {
	/// <summary>
	/// The Word window a manager works in: the document and window of an event, or Word's active
	/// window, and the handle of the Word main window (OpusApp) that shows it.
	/// </summary>
	internal sealed class WordContextArgs : IDisposable {
		private IntPtr hostHandle = IntPtr.Zero;

		/// <summary>
		/// The context of Word's active window.
		/// </summary>
		internal WordContextArgs(OBDELIXWordTaskPanesManager manager) {
			WindowWrapper window = manager.WordApplication != null ? manager.WordApplication.GetActiveWindow() : null;
			try {
				SetHostHandle(window);
			}
			finally {
				if (window != null) window.Dispose();
			}
		}

		/// <summary>
		/// The context of a WindowActivate event.
		/// </summary>
		internal WordContextArgs(OBDELIXWordTaskPanesManager manager, object document, object window) {
			using (WindowWrapper wrapper = window != null ? new WindowWrapper(window) : null) {
				SetHostHandle(wrapper);
			}
		}

		/// <summary>
		/// The main window whose caption holds the window's caption; the active Word main window
		/// when there is no window or none matches.
		/// </summary>
		private void SetHostHandle(WindowWrapper window) {
			if (window != null) {
				hostHandle = Utils.FindMainWindowInProcess(WindowsAPI.GetDesktopWindow(), window.Caption, Globals.WordWindowClassName, false);
			}
			if (hostHandle == IntPtr.Zero) {
				hostHandle = WindowsAPI.GetActiveWindow(Globals.WordWindowClassName);
			}
		}

		internal IntPtr HostHandle {
			get { return hostHandle; }
		}

		public void Dispose() {
			hostHandle = IntPtr.Zero;
		}
	}
}
