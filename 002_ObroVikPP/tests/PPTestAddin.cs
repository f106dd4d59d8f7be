using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.InteropServices;
using ObroVik.MSO;
using ObroVik.PP;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace ObroVikPP.Tests
{
	/// <summary>An add-in module with one PowerPoint pane item, built as the plugin builds its own.</summary>
	[ComVisible(true), ProgId("ObroVikPP.Tests.PPTestAddin"), Guid("0C4B7A52-91D3-4E0B-8C63-2F5E8A1D7B44")]
	public class PPTestAddin : OBDELIXAddinModule
	{
		/// <summary>Runs at the end of the constructor, before the host connects the module.</summary>
		internal static Action<PPTestAddin> Setup;
		internal static PPTestAddin Instance;
		private IContainer components = new Container();
		internal OBDELIXPowerPointTaskPanesManager Manager;
		internal OBDELIXPowerPointTaskPanesCollectionItem Item;
		internal readonly List<string> Errors = new List<string>();

		[ComRegisterFunction]
		public static void AddinRegister(Type t) { OBDELIXRegister(t); }

		[ComUnregisterFunction]
		public static void AddinUnregister(Type t) { OBDELIXUnregister(t); }

		public PPTestAddin()
		{
			Manager = new OBDELIXPowerPointTaskPanesManager(components);
			Item = new OBDELIXPowerPointTaskPanesCollectionItem(components);
			Manager.Items.Add(Item);
			Manager.SetOwner(this);
			Item.AllowedDropPositions = OBDELIXPowerPointAllowedDropPositions.PpMsoCTPDockPositionLeft;
			Item.Position = OBDELIXPowerPointTaskPanePosition.OfficeMsoCTPDockPositionLeft;
			Item.TaskPaneClassName = "ObroVikPP.Tests.TestPane";
			Manager.OBDELIXError += (s, e) => Errors.Add(e.Error.Message);
			AddinName = "PP Test";
			SupportedApps = OBDELIXOfficeHostApp.ohaPowerPoint;
			Instance = this;
			if (Setup != null) Setup(this);
		}

		public override IContainer GetContainer()
		{
			return components;
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
				components.Dispose();
			base.Dispose(disposing);
		}
	}

	/// <summary>The pane the item shows; it counts its show and hide events.</summary>
	public class TestPane : OBDELIXPowerPointTaskPane
	{
		/// <summary>Runs in the constructor, so handlers join before the first show.</summary>
		internal static Action<TestPane> Created;
		internal int Shown, Hidden;

		public TestPane()
		{
			OBDELIXAfterTaskPaneShow += (s, e) => Shown++;
			OBDELIXAfterTaskPaneHide += (s, e) => Hidden++;
			if (Created != null) Created(this);
		}
	}
}
