using System;
using System.Runtime.InteropServices;
using ObroVik.Extensions;
using PowerPoint = Microsoft.Office.Interop.PowerPoint;

namespace ObroVik.PP
{
	/// <summary>
	/// The PowerPoint application the add-in runs in.
	/// </summary>
	internal sealed class PowerPointApplicationWrapper : IDisposable
	{
		private PowerPoint.Application application;

		internal PowerPointApplicationWrapper(object application)
		{
			this.application = (PowerPoint.Application)application;
		}
		internal object Object
		{
			get { return this.application; }
		}
		/// <summary>
		/// The major number of Version ("14.0" is v2010).
		/// </summary>
		internal OBDELIXPowerPointVersion PowerPointVersion
		{
			get { return (OBDELIXPowerPointVersion)(int)double.Parse(this.application.Version, System.Globalization.CultureInfo.InvariantCulture); }
		}
		/// <summary>
		/// PowerPoint's main window: the window of the version's frame class whose caption shows the
		/// active document window's caption.
		/// </summary>
		internal IntPtr HostHandle
		{
			get
			{
				string caption = string.Empty;
				using (DocumentWindowWrapper window = this.GetActiveWindow())
				{
					if (window != null)
						caption = window.Caption;
				}
				return Utils.FindMainWindowInProcess(WindowsAPI.GetDesktopWindow(), caption, Utils.PowerPointWindowClass((int)this.PowerPointVersion), false);
			}
		}
		/// <summary>
		/// Null when no presentation is open.
		/// </summary>
		internal PresentationWrapper GetActivePresentation()
		{
			try
			{
				return new PresentationWrapper(this.application.ActivePresentation);
			}
			catch (COMException)
			{
				return null;
			}
		}
		/// <summary>
		/// Null when no document window is open.
		/// </summary>
		internal DocumentWindowWrapper GetActiveWindow()
		{
			try
			{
				return new DocumentWindowWrapper(this.application.ActiveWindow);
			}
			catch (COMException)
			{
				return null;
			}
		}
		public void Dispose()
		{
			this.application = null;
		}
	}

	internal sealed class PresentationWrapper : IDisposable
	{
		private PowerPoint.Presentation presentation;

		internal PresentationWrapper(PowerPoint.Presentation presentation)
		{
			this.presentation = presentation;
		}
		internal object Object
		{
			get { return this.presentation; }
		}
		public void Dispose()
		{
			this.presentation = null;
		}
	}

	internal sealed class DocumentWindowWrapper : IDisposable
	{
		private PowerPoint.DocumentWindow window;

		internal DocumentWindowWrapper(PowerPoint.DocumentWindow window)
		{
			this.window = window;
		}
		internal object Object
		{
			get { return this.window; }
		}
		internal string Caption
		{
			get { return this.window.Caption; }
		}
		public void Dispose()
		{
			this.window = null;
		}
	}
}
