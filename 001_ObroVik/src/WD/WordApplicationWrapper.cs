using System;
using System.Reflection;
using ObroVik.Extensions;

namespace ObroVik.WD {
	/// <summary>
	/// Late-bound access to Word.Application: the manager holds the host object without a
	/// reference to Word's type library.
	/// </summary>
	internal sealed class WordApplicationWrapper : IDisposable {
		private object application;

		internal WordApplicationWrapper(object application) {
			this.application = application;
		}

		internal object Object {
			get { return application; }
		}

		/// <summary>
		/// The major number of Application.Version ("14.0" gives v2010); vUnknown when it cannot
		/// be read.
		/// </summary>
		internal OBDELIXHostVersion WordVersion {
			get {
				try {
					string version = Convert.ToString(GetProperty(application, "Version"));
					return (OBDELIXHostVersion)new Version(version).Major;
				}
				catch (Exception) {
					return OBDELIXHostVersion.vUnknown;
				}
			}
		}

		/// <summary>
		/// The window of the active document, or null when no document is open.
		/// </summary>
		internal WindowWrapper GetActiveWindow() {
			object window = null;
			try {
				window = GetProperty(application, "ActiveWindow");
				if (window == null) {
					object document = GetProperty(application, "ActiveDocument");
					if (document != null) window = GetProperty(document, "Window");
				}
			}
			catch (Exception) {
				window = null;
			}
			return window == null ? null : new WindowWrapper(window);
		}

		internal static object GetProperty(object target, string name) {
			if (target == null) return null;
			PropertyInfo property = target.GetType().GetProperty(name);
			if (property == null) return null;
			try {
				return property.GetValue(target, null);
			}
			catch (TargetInvocationException e) {
				throw e.InnerException;
			}
		}

		public void Dispose() {
			application = null;
		}
	}

	/// <summary>
	/// Late-bound Word.Window.
	/// </summary>
	internal sealed class WindowWrapper : IDisposable {
		private object window;

		internal WindowWrapper(object window) {
			this.window = window;
		}

		internal object Object {
			get { return window; }
		}

		/// <summary>
		/// The window's caption; where the window has none, the name of its document, which Word
		/// shows as the caption.
		/// </summary>
		internal string Caption {
			get {
				object caption = WordApplicationWrapper.GetProperty(window, "Caption");
				if (caption == null) {
					caption = WordApplicationWrapper.GetProperty(WordApplicationWrapper.GetProperty(window, "Document"), "Name");
				}
				return Convert.ToString(caption);
			}
		}

		public void Dispose() {
			window = null;
		}
	}
}
