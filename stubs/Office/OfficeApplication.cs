// Stand-in for the main window of an Office application (Word, Excel, PowerPoint): a Windows Forms window whose
// control Names are Office's window class names, with the ribbon, the command bars, a status bar and the document
// area that shows each open document (a file shown as editable text). It registers the application in the
// running object table. Shared by the Word, Excel and PowerPoint stand-ins.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace Microsoft.Office.Core
{
	public abstract class OfficeApplication
	{
		readonly string progId;
		readonly StatusStrip statusStrip = new StatusStrip { AutoSize = false, Height = 22 };
		readonly ToolStripStatusLabel status = new ToolStripStatusLabel();
		internal readonly List<OfficeDocument> Open = new List<OfficeDocument>();
		int untitled;
		bool quitting;

		protected OfficeApplication(string progId, string className, string areaName, string title)
		{
			this.progId = progId;
			Title = title;
			MainWindow = new Form { Name = className, Text = title, Width = 1000, Height = 700 };
			DocumentArea = new Panel { Name = areaName, Dock = DockStyle.Fill };
			ToolStripPanel bars = new ToolStripPanel { Name = "MsoCommandBarDock", Dock = DockStyle.Top };
			RibbonTabs = new TabControl { Name = "NetUIHWND", Dock = DockStyle.Top, Height = 120 };
			statusStrip.Items.Add(status);
			MainWindow.Controls.Add(DocumentArea);
			MainWindow.Controls.Add(bars);
			MainWindow.Controls.Add(RibbonTabs);
			MainWindow.Controls.Add(statusStrip);
			CommandBars = new CommandBars(bars);
			MainWindow.Activated += (s, e) => { if (ActiveDoc != null) OnWindowActivate(ActiveDoc); };
			MainWindow.FormClosed += (s, e) => RunningObjectTable.Revoke(progId, this);
			RunningObjectTable.Register(progId, this);
		}

		internal string Title { get; private set; }
		/// <summary>The application's main window (Office's frame window).</summary>
		public Form MainWindow { get; private set; }
		/// <summary>The window that holds the documents (_WwF, XLDESK, MDIClient).</summary>
		public Control DocumentArea { get; private set; }
		/// <summary>The ribbon: a tab page per customUI tab, a group box per group, a button per button; Names are the ids.</summary>
		public TabControl RibbonTabs { get; private set; }
		public CommandBars CommandBars { get; private set; }
		public string Version { get { return "14.0"; } }
		public bool Visible { get { return MainWindow.Visible; } set { MainWindow.Visible = value; } }
		public string StatusBar { get { return status.Text; } set { status.Text = value; } }

		internal OfficeDocument ActiveDoc { get; private set; }
		internal abstract object ActiveWindowObject { get; }

		/// <summary>Builds the add-in's part of the ribbon from its customUI XML and calls its onLoad.</summary>
		public void LoadRibbon(object addIn, string customUI)
		{
			if (!string.IsNullOrEmpty(customUI)) new AddInRibbon(this, addIn, customUI);
		}

		/// <summary>The application has started: raises Startup (where the application has it) and shows the window.</summary>
		public void Start()
		{
			OnStartup();
			MainWindow.Show();
			if (ActiveDoc != null) OnWindowActivate(ActiveDoc);
		}

		/// <summary>The application quits: raises Quit (where the application has it) once.</summary>
		public void RaiseQuit()
		{
			if (quitting) return;
			quitting = true;
			OnQuit();
		}

		/// <summary>Opens a file given at start, in place of the new empty document, as Office does.</summary>
		public void OpenInPlaceOfNew(string fileName)
		{
			List<OfficeDocument> untitled = Open.FindAll(d => d.Path.Length == 0);
			OpenDocument(fileName);
			foreach (OfficeDocument d in untitled) d.Close();
		}

		protected virtual void OnStartup() { }
		protected virtual void OnQuit() { }
		internal abstract void OnWindowActivate(OfficeDocument doc);
		internal abstract OfficeDocument CreateDocument();
		internal abstract string DefaultExtension { get; }
		internal abstract string UntitledName { get; }

		internal OfficeDocument AddDocument()
		{
			OfficeDocument doc = CreateDocument();
			doc.Name = UntitledName + (++untitled);
			Show(doc);
			return doc;
		}

		internal OfficeDocument OpenDocument(string fileName)
		{
			string full = System.IO.Path.GetFullPath(fileName);
			foreach (OfficeDocument d in Open) {
				if (string.Equals(System.IO.Path.GetFullPath(d.FullName), full, StringComparison.OrdinalIgnoreCase)) {
					d.Activate();
					return d;
				}
			}
			OfficeDocument doc = CreateDocument();
			doc.Load(full, fileName);
			Show(doc);
			return doc;
		}

		void Show(OfficeDocument doc)
		{
			Open.Add(doc);
			DocumentArea.Controls.Add(doc.View);
			doc.Activate();
		}

		internal void Activate(OfficeDocument doc)
		{
			ActiveDoc = doc;
			doc.View.BringToFront();
			MainWindow.Text = doc.Name + " - " + Title;
			if (MainWindow.Visible) OnWindowActivate(doc);
		}

		internal void Closed(OfficeDocument doc)
		{
			Open.Remove(doc);
			DocumentArea.Controls.Remove(doc.View);
			doc.View.Dispose();
			if (ActiveDoc == doc) {
				ActiveDoc = null;
				MainWindow.Text = Title;
				if (Open.Count > 0) Open[Open.Count - 1].Activate();
			}
		}
	}

	/// <summary>A document: its file, shown as editable text.</summary>
	public abstract class OfficeDocument
	{
		internal readonly OfficeApplication App;
		internal readonly TextBox View = new TextBox { Multiline = true, Dock = DockStyle.Fill, ScrollBars = ScrollBars.Both, WordWrap = false };
		byte[] content = new byte[0];
		string shown = "";

		protected OfficeDocument(OfficeApplication app)
		{
			App = app;
		}

		public string Name { get; internal set; }
		public string Path { get; private set; } = "";
		public string FullName { get { return Path.Length == 0 ? Name : System.IO.Path.GetFullPath(System.IO.Path.Combine(Path, Name)); } }

		internal void Load(string fullName, string given)
		{
			content = File.ReadAllBytes(fullName);
			// A large file shows its first 64 KB only (Mono's text box takes minutes to lay out tens of megabytes); its bytes
			// stay whole unless that text is edited.
			shown = Encoding.UTF8.GetString(content, 0, Math.Min(content.Length, 1 << 16));
			View.Text = shown;
			Place(given, fullName);
		}

		/// <summary>
		/// Name and Path as Office answers them for a file the caller named by a full path: in the caller's form, so
		/// that Path &amp; "\" &amp; Name is the name it opened or saved (GetFullPath under MONO_IOMAP turns "\" into "/").
		/// </summary>
		void Place(string given, string full)
		{
			Name = System.IO.Path.GetFileName(full);
			Path = System.IO.Path.IsPathRooted(given) ? given.Substring(0, given.LastIndexOfAny(new[] { '\\', '/' })) : System.IO.Path.GetDirectoryName(full);
		}

		public void Activate()
		{
			App.Activate(this);
		}

		/// <summary>Writes the file: the text when it was edited, else the bytes as read. An unsaved document goes to My Documents.</summary>
		public void Save()
		{
			if (Path.Length == 0) {
				SaveTo(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), Name + App.DefaultExtension));
				return;
			}
			if (View.Text != shown) content = Encoding.UTF8.GetBytes(View.Text);
			File.WriteAllBytes(FullName, content);
			shown = View.Text;
		}

		internal void SaveTo(object fileName)
		{
			string given = Convert.ToString(fileName);
			if (!System.IO.Path.HasExtension(given.Replace('\\', '/'))) given += App.DefaultExtension; // Office adds its default extension
			string full = System.IO.Path.GetFullPath(given);
			if (View.Text != shown) content = Encoding.UTF8.GetBytes(View.Text);
			File.WriteAllBytes(full, content);
			shown = View.Text;
			Place(given, full);
			if (App.ActiveDoc == this) App.MainWindow.Text = Name + " - " + App.Title;
		}

		public void Close()
		{
			App.Closed(this);
		}
	}

	/// <summary>The open documents of an application, in the order they were opened.</summary>
	public abstract class OfficeDocuments<T> : IEnumerable where T : OfficeDocument
	{
		internal readonly OfficeApplication App;

		internal OfficeDocuments(OfficeApplication app)
		{
			App = app;
		}

		public int Count { get { return App.Open.Count; } }
		public T this[object Index] {
			get {
				if (Index is string) return (T)App.Open.Find(d => string.Equals(d.Name, (string)Index, StringComparison.OrdinalIgnoreCase));
				return (T)App.Open[Convert.ToInt32(Index) - 1];
			}
		}

		public IEnumerator GetEnumerator() { return App.Open.ToArray().GetEnumerator(); }
	}
}
