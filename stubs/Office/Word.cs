// Stand-in for the Word object model (Microsoft.Office.Interop.Word): the Word application window OpusApp with
// its document area _WwF, its documents (files shown as editable text) and its events Startup, Quit and
// WindowActivate.
using System;
using System.Runtime.InteropServices;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Word
{
	public delegate void ApplicationEvents4_StartupEventHandler();
	public delegate void ApplicationEvents4_QuitEventHandler();
	public delegate void ApplicationEvents4_WindowActivateEventHandler(Document Doc, Window Wn);

	/// <summary>The sink interface of Word's application events.</summary>
	[Guid("00020A01-0000-0000-C000-000000000046")]
	public interface ApplicationEvents4
	{
		void Startup();
		void Quit();
		void WindowActivate(Document Doc, Window Wn);
	}

	public interface _Application
	{
		Documents Documents { get; }
		Document ActiveDocument { get; }
		string StatusBar { get; set; }
		string Version { get; }
		bool Visible { get; set; }
		Template NormalTemplate { get; }
	}

	public class Application : OfficeApplication, _Application
	{
		public Application() : base("Word.Application", "OpusApp", "_WwF", "Microsoft Word")
		{
			Documents = new Documents(this);
			NormalTemplate = new Template();
			AddDocument();
		}

		public Documents Documents { get; private set; }
		public Template NormalTemplate { get; private set; }
		public Document ActiveDocument {
			get {
				if (ActiveDoc == null) throw new COMException("This command is not available because no document is open.");
				return (Document)ActiveDoc;
			}
		}

		public event ApplicationEvents4_StartupEventHandler Startup;
		public event ApplicationEvents4_QuitEventHandler Quit;
		public event ApplicationEvents4_WindowActivateEventHandler WindowActivate;

		protected override void OnStartup() { Startup?.Invoke(); }
		protected override void OnQuit() { Quit?.Invoke(); }
		internal override void OnWindowActivate(OfficeDocument doc) { WindowActivate?.Invoke((Document)doc, ((Document)doc).Window); }
		internal override object ActiveWindowObject { get { return ActiveDoc == null ? null : ((Document)ActiveDoc).Window; } }
		internal override OfficeDocument CreateDocument() { return new Document(this); }
		internal override string DefaultExtension { get { return ".docx"; } }
		internal override string UntitledName { get { return "Document"; } }
	}

	public class Documents : OfficeDocuments<Document>
	{
		internal Documents(Application app) : base(app) { }

		public Document Open(object FileName)
		{
			return (Document)App.OpenDocument(Convert.ToString(FileName));
		}

		public Document Add()
		{
			return (Document)App.AddDocument();
		}
	}

	public class Document : OfficeDocument
	{
		internal Document(Application app) : base(app)
		{
			Window = new Window(this);
		}

		public Window Window { get; private set; }

		public void SaveAs(object FileName)
		{
			SaveTo(FileName);
		}
	}

	public class Window
	{
		internal Window(Document doc)
		{
			Document = doc;
		}

		public Document Document { get; private set; }
	}

	public class Template
	{
		public bool Saved { get; set; } = true;
	}
}
