// Stand-in for the Excel object model (Microsoft.Office.Interop.Excel): the Excel application window XLMAIN with
// its document area XLDESK, its workbooks (files shown as editable text) and its WindowActivate event.
using System;
using System.Runtime.InteropServices;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Excel
{
	public enum XlSaveAsAccessMode
	{
		xlNoChange = 1,
		xlShared = 2,
		xlExclusive = 3
	}

	public delegate void AppEvents_WindowActivateEventHandler(Workbook Wb, Window Wn);

	/// <summary>The sink interface of Excel's application events.</summary>
	[Guid("00024413-0000-0000-C000-000000000046")]
	public interface AppEvents
	{
		void WindowActivate(Workbook Wb, Window Wn);
	}

	public interface _Application
	{
		Workbooks Workbooks { get; }
		Workbook ActiveWorkbook { get; }
		string StatusBar { get; set; }
		string Version { get; }
		bool Visible { get; set; }
	}

	public class Application : OfficeApplication, _Application
	{
		public Application() : base("Excel.Application", "XLMAIN", "XLDESK", "Microsoft Excel")
		{
			Workbooks = new Workbooks(this);
			AddDocument();
		}

		public Workbooks Workbooks { get; private set; }
		/// <summary>Null when no workbook is open, as in Excel.</summary>
		public Workbook ActiveWorkbook { get { return (Workbook)ActiveDoc; } }

		public event AppEvents_WindowActivateEventHandler WindowActivate;

		internal override void OnWindowActivate(OfficeDocument doc) { WindowActivate?.Invoke((Workbook)doc, ((Workbook)doc).Window); }
		internal override object ActiveWindowObject { get { return ActiveDoc == null ? null : ((Workbook)ActiveDoc).Window; } }
		internal override OfficeDocument CreateDocument() { return new Workbook(this); }
		internal override string DefaultExtension { get { return ".xlsx"; } }
		internal override string UntitledName { get { return "Book"; } }
	}

	public class Workbooks : OfficeDocuments<Workbook>
	{
		internal Workbooks(Application app) : base(app) { }

		public Workbook Open(string Filename)
		{
			return (Workbook)App.OpenDocument(Filename);
		}

		public Workbook Add()
		{
			return (Workbook)App.AddDocument();
		}
	}

	public class Workbook : OfficeDocument
	{
		internal Workbook(Application app) : base(app)
		{
			Window = new Window(this);
		}

		internal Window Window { get; private set; }

		/// <summary>Only Filename is used; the access mode changes nothing for a file of text.</summary>
		public void SaveAs(object Filename, object FileFormat = null, object Password = null, object WriteResPassword = null,
			object ReadOnlyRecommended = null, object CreateBackup = null, XlSaveAsAccessMode AccessMode = XlSaveAsAccessMode.xlNoChange)
		{
			SaveTo(Filename);
		}
	}

	public class Window
	{
		internal Window(Workbook wb)
		{
			Workbook = wb;
		}

		internal Workbook Workbook { get; private set; }
	}
}
