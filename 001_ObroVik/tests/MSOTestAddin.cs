/*
 * A COM-visible add-in module that puts a ribbon tab, a command bar and Word, Excel and PowerPoint
 * event components into one container, and logs every click, event and component disposal that
 * reaches it. The COM register and unregister functions pass the type to the base class's
 * OBDELIXRegister and OBDELIXUnregister. GetContainer hands the container to the base module. The
 * constructor also joins the module to its own add-in events through a ConnectionPointConnector,
 * so the explicit IOBDELIXAddinModuleEvents methods log the module's lifecycle. The tests assert
 * on the exact strings and the order in Log.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.InteropServices;
using ObroVik.MSO;

namespace ObroVik.Tests
{
	/// <summary>A small add-in module, built as the plugin builds its own, that records what reaches it.</summary>
	[ComVisible(true), ProgId("ObroVik.Tests.MSOTestAddin"), Guid("5B0E6C1A-3F0B-4C8E-9A57-7E2D41B1C0A1")]
	public class MSOTestAddin : OBDELIXAddinModule, IOBDELIXAddinModuleEvents
	{
		/// <summary>
		/// Holds every component the constructor creates; the base module reaches them through
		/// GetContainer.
		/// </summary>
		private IContainer components;
		/// <summary>
		/// Entries are only appended, so their order is the order of arrival; MSOAddinModuleTests
		/// checks positions in it.
		/// </summary>
		internal readonly List<string> Log = new List<string>();
		internal OBDELIXRibbonTab Tab;
		internal OBDELIXRibbonGroup Group;
		internal OBDELIXRibbonButton Open, Save;
		internal OBDELIXCommandBar Bar;
		internal OBDELIXCommandBarButton BarOpen;
		internal OBDELIXWordAppEvents WordEvents;
		internal OBDELIXExcelAppEvents ExcelEvents;
		internal OBDELIXPowerPointAppEvents PowerPointEvents;
		private ConnectionPointConnector connector;

		/// <summary>
		/// Run by COM registration with the class's Type; the base class writes the add-in keys.
		/// </summary>
		[ComRegisterFunction]
		public static void AddinRegister(Type t) { OBDELIXRegister(t); }

		[ComUnregisterFunction]
		public static void AddinUnregister(Type t) { OBDELIXUnregister(t); }

		public MSOTestAddin()
		{
			components = new Container();
			Tab = new OBDELIXRibbonTab(components) { Id = "msoTestTab", Caption = "Test" };
			Group = new OBDELIXRibbonGroup(components) { Id = "msoTestGroup", Caption = "Documents" };
			Open = new OBDELIXRibbonButton(components) { Id = "msoTestOpen", Caption = "Open", ImageMso = "FileOpen", Size = OBDELIXRibbonXControlSize.Large };
			Save = new OBDELIXRibbonButton(components) { Id = "msoTestSave", Caption = "Save", Enabled = false };
			// Each of the four ribbon controls is offered in the Word, Excel and PowerPoint
			// ribbons.
			foreach (OBDELIXRibbonControlBase c in new OBDELIXRibbonControlBase[] { Tab, Group, Open, Save }) {
				c.Ribbons = OBDELIXRibbons.WordDocument | OBDELIXRibbons.ExcelWorkbook | OBDELIXRibbons.PowerPointPresentation;
			}
			// Nesting: Tab holds Group, and Group holds Open, then Save.
			Tab.Controls.Add(Group);
			Group.Controls.Add(Open);
			Group.Controls.Add(Save);
			// Temporary is set on the bar, and the test checks that the bar is gone after the host
			// shuts down.
			Bar = new OBDELIXCommandBar(components) { CommandBarName = "MSOTestBar", Temporary = true };
			BarOpen = new OBDELIXCommandBarButton(components) { Caption = "Open", Temporary = true };
			Bar.Controls.Add(BarOpen);
			WordEvents = new OBDELIXWordAppEvents(components);
			ExcelEvents = new OBDELIXExcelAppEvents(components);
			PowerPointEvents = new OBDELIXPowerPointAppEvents(components);
			AddinName = "MSO Test";
			SupportedApps = OBDELIXOfficeHostApp.ohaExcel | OBDELIXOfficeHostApp.ohaWord | OBDELIXOfficeHostApp.ohaPowerPoint;

			// Each handler logs a string in the exact form the tests match, e.g. "OnClick
			// msoTestOpen" or "Click Open".
			Open.OnClick += (s, c, p) => Note("OnClick " + c.Id);
			BarOpen.Click += s => Note("Click " + ((OBDELIXCommandBarButton)s).Caption);
			// The handler receives the document as an object; the cast to Word's Document reads
			// its Name, "Document1" in the tests.
			WordEvents.WindowActivate += (s, doc, w) => Note("WindowActivate " + ((Microsoft.Office.Interop.Word.Document)doc).Name);
			WordEvents.Startup += (s, e) => Note("Startup");
			WordEvents.Quit += (s, e) => Note("Quit");
			ExcelEvents.WindowActivate += (s, wb, w) => Note("WindowActivate " + ((Microsoft.Office.Interop.Excel.Workbook)wb).Name);
			PowerPointEvents.WindowActivate += (s, p, w) => Note("WindowActivate " + ((Microsoft.Office.Interop.PowerPoint.Presentation)p).Name);
			// This runs after all nine components exist, so each logs "Disposed " plus its type
			// name; a component added after this loop would not be logged.
			foreach (IComponent c in components.Components) c.Disposed += (s, e) => Note("Disposed " + s.GetType().Name);
			// As a task-pane manager joins the module's events.
			connector = new ConnectionPointConnector(this, this, new Guid("441D6D15-71C6-43f7-89AF-B56EA1516DAE"));
		}

		/// <summary>Records what reached the module; printed too, for a look at OfficeHost by hand.</summary>
		private void Note(string what)
		{
			// Logged before the console write, so Log holds the entry even if writing fails.
			Log.Add(what);
			Console.WriteLine(what);
		}

		public override IContainer GetContainer()
		{
			return components;
		}

		/// <summary>
		/// Reached as a sink of the module's own events through the connector; HostType goes into
		/// the text, and the test compares against addin.HostType.
		/// </summary>
		void IOBDELIXAddinModuleEvents.AddinInitialize(object sender, EventArgs e) { Note("AddinInitialize " + HostType); }
		void IOBDELIXAddinModuleEvents.AddinStartupComplete(object sender, EventArgs e) { Note("AddinStartupComplete"); }
		void IOBDELIXAddinModuleEvents.AddinBeginShutdown(object sender, EventArgs e) { Note("AddinBeginShutdown"); }
		void IOBDELIXAddinModuleEvents.AddinFinalize(object sender, EventArgs e) { Note("AddinFinalize"); }
	}
}
