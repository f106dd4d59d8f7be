using System;
using System.Windows.Forms;

namespace ObroVik.Extensions
{
	/// <summary>
	/// The host's window a pane is embedded in, found from its handle.
	/// </summary>
	internal class ObdelixAppWindow
	{
		private OBDELIXForm fForm;
		private Control fWindow;

		internal ObdelixAppWindow(OBDELIXForm form)
		{
			fForm = form;
		}
		internal Control Window
		{
			get { return fWindow; }
		}
		/// <summary>
		/// Throws when the handle names no window of this process.
		/// </summary>
		internal Control Attach(IntPtr handle)
		{
			fWindow = Control.FromHandle(handle);
			if (fWindow == null)
				throw new Exception("The application window is not found.");
			return fWindow;
		}
		internal void Detach()
		{
			fWindow = null;
		}
	}
}
