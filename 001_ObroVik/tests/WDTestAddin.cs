/*
 * Defines a Word pane class and a COM-visible module that adds one task-pane item to a manager,
 * set to show that pane docked left, with drag-and-drop on only when asked. Start and Shutdown
 * play Office's part, calling the module's connection methods in Office's order around starting
 * and closing a simulated host. The Word and Excel pane tests both use them.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using Extensibility;
using Microsoft.Office.Core;
using Microsoft.Win32;
using ObroVik.MSO;
using ObroVik.WD;

namespace ObroVik.Tests
{
	/// <summary>A Word pane class of the add-in, as the plugin's OBDELIXWordTaskPane1.</summary>
	public class WDTestPane : OBDELIXWordTaskPane
	{
	}

	/// <summary>An add-in module that lays out its Word task pane as the plugin does.</summary>
	[ComVisible(true), ProgId("ObroVik.Tests.WDTestAddin"), Guid("6A1F2C3D-4E5F-4A6B-8C7D-9E0F1A2B3C4D")]
	public class WDTestAddin : OBDELIXAddinModule
	{
		private readonly IContainer components = new Container();
		internal readonly OBDELIXWordTaskPanesManager Manager;
		internal readonly OBDELIXWordTaskPanesCollectionItem Item;

		public WDTestAddin() : this(false)
		{
		}

		/// <summary>
		/// The item is added to the manager and the manager is given its owner before the item's
		/// properties are set.
		/// </summary>
		internal WDTestAddin(bool dragDrop)
		{
			Manager = new OBDELIXWordTaskPanesManager(components);
			Item = new OBDELIXWordTaskPanesCollectionItem(components);
			Manager.Items.Add(Item);
			Manager.SetOwner(this);
			// At first only the left edge is allowed as a drop target; WDTaskPanesTests sees Right
			// added after moving the pane there with drag-and-drop on.
			Item.AllowedDropPositions = OBDELIXWordAllowedDropPositions.MsoCTPDockPositionLeft;
			Item.IsDragDropAllowed = dragDrop;
			Item.Position = OBDELIXWordTaskPanePosition.MsoCTPDockPositionLeft;
			Item.Splitter = OBDELIXWordSplitter.None;
			// The full name, with its namespace; WDTaskPanesTests also sets the short name
			// "WDTestPane".
			Item.TaskPaneClassName = "ObroVik.Tests.WDTestPane";
			Item.UseOfficeThemeForBackground = true;
			SupportedApps = OBDELIXOfficeHostApp.ohaWord;
		}

		public override IContainer GetContainer()
		{
			return components;
		}

		/// <summary>Office's part: connect to a new host, then start it, which activates its window.</summary>
		internal static OfficeApplication Start(string app, OBDELIXAddinModule addin)
		{
			// The host is created but not started, so the module connects before any window is
			// activated; host.Start comes last, and its activation is what shows the pane.
			OfficeApplication host = OfficeHost.Program.CreateApplication(app);
			Array custom = new object[0];
			// The module is passed as its own add-in instance; custom is an empty array, as no
			// custom data is passed.
			addin.OnConnection(host, ext_ConnectMode.ext_cm_Startup, addin, ref custom);
			addin.OnStartupComplete(ref custom);
			host.Start();
			return host;
		}

		internal static void Shutdown(OBDELIXAddinModule addin, OfficeApplication host)
		{
			Array custom = new object[0];
			// Order of Office's calls: Quit, begin shutdown, disconnection, then closing the main
			// window.
			host.RaiseQuit();
			addin.OnBeginShutdown(ref custom);
			addin.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, ref custom);
			host.MainWindow.Close();
			// Removes the module's add-in key for the host's application, so no saved state
			// carries over to the next test. Any host that is not a Word Application is taken as
			// Excel, and false keeps DeleteSubKeyTree from throwing when the key is absent.
			Registry.CurrentUser.DeleteSubKeyTree(@"Software\Microsoft\Office\" + OfficeHost.Program.AppKeyName(host is Microsoft.Office.Interop.Word.Application ? "word" : "excel") + @"\Addins\" + Marshal.GenerateProgIdForType(addin.GetType()), false);
		}
	}
}
