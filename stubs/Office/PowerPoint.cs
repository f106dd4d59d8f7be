// Stand-in for the PowerPoint object model (Microsoft.Office.Interop.PowerPoint): the PowerPoint application
// window PPTFrameClass with its document area MDIClient, its presentations (files shown as editable text) and its
// WindowActivate event.
using System;
using System.Runtime.InteropServices;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.PowerPoint
{
	public delegate void EApplication_WindowActivateEventHandler(Presentation Pres, DocumentWindow Wn);

	/// <summary>The sink interface of PowerPoint's application events.</summary>
	[Guid("914934C2-5A91-11CF-8700-00AA0060263B")]
	public interface EApplication
	{
		void WindowActivate(Presentation Pres, DocumentWindow Wn);
	}

	public interface _Application
	{
		Presentations Presentations { get; }
		Presentation ActivePresentation { get; }
		string Version { get; }
	}

	public partial class Application : OfficeApplication, _Application
	{
		public Application() : base("PowerPoint.Application", "PPTFrameClass", "MDIClient", "Microsoft PowerPoint")
		{
			Presentations = new Presentations(this);
			AddDocument();
		}

		public Presentations Presentations { get; private set; }
		public Presentation ActivePresentation {
			get {
				if (ActiveDoc == null) throw new COMException("Application (unknown member) : Invalid request.  There is no active presentation.");
				return (Presentation)ActiveDoc;
			}
		}

		public event EApplication_WindowActivateEventHandler WindowActivate;

		internal override void OnWindowActivate(OfficeDocument doc) { WindowActivate?.Invoke((Presentation)doc, ((Presentation)doc).Window); }
		internal override object ActiveWindowObject { get { return ActiveDoc == null ? null : ((Presentation)ActiveDoc).Window; } }
		internal override OfficeDocument CreateDocument() { return new Presentation(this); }
		internal override string DefaultExtension { get { return ".pptx"; } }
		internal override string UntitledName { get { return "Presentation"; } }
	}

	public class Presentations : OfficeDocuments<Presentation>
	{
		internal Presentations(Application app) : base(app) { }

		/// <summary>ReadOnly, Untitled and WithWindow are taken as given: every presentation has its window.</summary>
		public Presentation Open(string FileName, MsoTriState ReadOnly = MsoTriState.msoFalse, MsoTriState Untitled = MsoTriState.msoFalse, MsoTriState WithWindow = MsoTriState.msoTrue)
		{
			return (Presentation)App.OpenDocument(FileName);
		}

		/// <summary>
		/// PowerPoint's Add takes an optional WithWindow flag, absent here; each new presentation
		/// gets a window and becomes active.
		/// </summary>
		public Presentation Add()
		{
			return (Presentation)App.AddDocument();
		}
	}

	public class Presentation : OfficeDocument
	{
		internal Presentation(Application app) : base(app)
		{
			Window = new DocumentWindow(this);
		}

		internal DocumentWindow Window { get; private set; }

		/// <summary>
		/// Only FileName is taken, while PowerPoint's SaveAs also has FileFormat and
		/// EmbedTrueTypeFonts arguments.
		/// </summary>
		public void SaveAs(string FileName)
		{
			SaveTo(FileName);
		}
	}

	public partial class DocumentWindow
	{
		internal DocumentWindow(Presentation pres)
		{
			Presentation = pres;
		}

		public Presentation Presentation { get; private set; }
	}
}
