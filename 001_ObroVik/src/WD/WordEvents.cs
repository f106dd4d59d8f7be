/*
 * Passes events on to the Word task pane manager. The add-in module's initialise and
 * begin-shutdown events call DoAddinInitialize and DoAddinBeginShutdown, and Word's WindowActivate
 * builds a context from the event's window and calls DoWindowActivate. The manager creates both
 * sinks with itself as target and attaches them through connection points.
 */
using System;
using System.Runtime.InteropServices;
using ObroVik.MSO;

namespace ObroVik.WD {
	/// <summary>
	/// The add-in module's events the Word manager listens to.
	/// </summary>
	internal sealed class WordAddinEvents : IOBDELIXAddinModuleEvents {
		private readonly OBDELIXWordTaskPanesManager manager;

		internal WordAddinEvents(OBDELIXWordTaskPanesManager manager) {
			this.manager = manager;
		}

		public void AddinInitialize(object sender, EventArgs e) {
			manager.DoAddinInitialize();
		}

		/// <summary>
		/// Startup completion and finalisation need no action from the manager, so these handlers
		/// are empty.
		/// </summary>
		public void AddinStartupComplete(object sender, EventArgs e) {
		}

		public void AddinBeginShutdown(object sender, EventArgs e) {
			manager.DoAddinBeginShutdown();
		}

		public void AddinFinalize(object sender, EventArgs e) {
		}
	}

	/// <summary>
	/// Word's application events (ApplicationEvents4) the manager listens to.
	/// </summary>
	[ComVisible(true)]
	[Guid("00020A01-0000-0000-C000-000000000046")]
	internal interface IWordApplicationEvents {
		void WindowActivate(object Doc, object Wn);
	}

	internal sealed class WordApplicationEvents : IWordApplicationEvents {
		private readonly OBDELIXWordTaskPanesManager manager;

		internal WordApplicationEvents(OBDELIXWordTaskPanesManager manager) {
			this.manager = manager;
		}

		public void WindowActivate(object Doc, object Wn) {
			// The context finds the Word main window from this window's caption, and is disposed
			// once DoWindowActivate has shown the panes.
			using (WordContextArgs contextArgs = new WordContextArgs(manager, Doc, Wn)) {
				manager.DoWindowActivate(contextArgs);
			}
		}
	}
}
