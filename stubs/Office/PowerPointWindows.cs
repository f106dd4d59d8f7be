// Stand-in for PowerPoint's document windows as the PowerPoint task panes reach them
// (Microsoft.Office.Interop.PowerPoint Application.ActiveWindow, DocumentWindow.Caption).
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.PowerPoint
{
	public partial class Application
	{
		/// <summary>The window of the active presentation; as in PowerPoint, asking with no window open fails.</summary>
		public DocumentWindow ActiveWindow {
			get {
				if (ActiveDoc == null) throw new COMException("Application (unknown member) : Invalid request.  There is no currently active document window.");
				return ((Presentation)ActiveDoc).Window;
			}
		}
	}

	public partial class DocumentWindow
	{
		/// <summary>The window's caption, the presentation's name, which the main window's title shows.</summary>
		public string Caption { get { return Presentation.Name; } }
	}
}
