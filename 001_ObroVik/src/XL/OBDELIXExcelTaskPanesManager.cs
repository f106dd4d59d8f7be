namespace ObroVik.XL {
	using System;
	using System.Reflection;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;
	using System.ComponentModel;
	using ObroVik.Extensions;
	using ObroVik.MSO;

	/// <summary>
	/// Represents the OBDELIXExcelTaskPanesManager component that shows the task panes of its items in Excel windows.
	/// </summary>
	[DesignTimeVisible(true)]
	[ComVisible(true)]
	[ToolboxItem(false)]
	[DefaultProperty("Items")]
	public sealed class OBDELIXExcelTaskPanesManager : Component {
		/// <summary>
		/// Window class of Excel's main window.
		/// </summary>
		internal const string ExcelWindowClassName = "XLMAIN";

		private bool disposed = false;
		private OBDELIXExcelTaskPanesCollection items = null;
		private AddinModuleWrapper addinModuleWrapper = null;
		private object excelApplication = null;
		private ConnectionPointConnector addinModuleConnector = null;
		private ConnectionPointConnector excelApplicationConnector = null;
		private Assembly callingAssembly = null;

		public OBDELIXExcelTaskPanesManager() {
			items = new OBDELIXExcelTaskPanesCollection(this);
		}

		public OBDELIXExcelTaskPanesManager(IContainer container) : this() {
			if (container != null) container.Add(this);
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public OBDELIXExcelTaskPanesCollection Items {
			get { return items; }
		}

		/// <summary>
		/// Joins the manager to the add-in module's events; panes are created from the caller's
		/// assembly. A null owner or a second call is reported through ProcessError.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public void SetOwner(object AddinModule) {
			try {
				if (DesignMode) return;
				if (AddinModule == null) throw new ArgumentException("Can not initialize owner to null");
				if (addinModuleWrapper != null) throw new Exception("Effort set initialized owner");
				addinModuleWrapper = new AddinModuleWrapper(AddinModule);
				callingAssembly = Assembly.GetCallingAssembly();
				addinModuleConnector = new ConnectionPointConnector(new ExcelAddinEvents(this), addinModuleWrapper.AddinModuleObj, new Guid("441D6D15-71C6-43f7-89AF-B56EA1516DAE"));
			}
			catch (Exception exc) {
				ExceptionManager.ProcessError(exc, this, GetType().Name + "." + MethodBase.GetCurrentMethod().Name);
			}
		}

		[Browsable(false)]
		public object AddinModule {
			get { return addinModuleWrapper != null ? addinModuleWrapper.AddinModuleObj : null; }
		}

		/// <summary>
		/// Returns a reference to Excel.Application.
		/// </summary>
		[Browsable(false)]
		public object ExcelAppObj {
			get { return excelApplication; }
		}

		internal Assembly CallingAssembly {
			get { return callingAssembly; }
		}

		/// <summary>
		/// The major number of Application.Version; vUnknown outside Excel.
		/// </summary>
		internal OBDELIXHostVersion ExcelVersion {
			get {
				try {
					return (OBDELIXHostVersion)new Version(Convert.ToString(GetProperty(excelApplication, "Version"))).Major;
				}
				catch (Exception) {
					return OBDELIXHostVersion.vUnknown;
				}
			}
		}

		internal OBDELIXWindowLayout GetObdelixLayout(OBDELIXExcelTaskPanesCollectionItem Item) {
			switch (Item.Position) {
				case OBDELIXExcelTaskPanePosition.Left: return OBDELIXWindowLayout.Left;
				case OBDELIXExcelTaskPanePosition.Top: return OBDELIXWindowLayout.Top;
				case OBDELIXExcelTaskPanePosition.Right: return OBDELIXWindowLayout.Right;
				case OBDELIXExcelTaskPanePosition.Bottom: return OBDELIXWindowLayout.Bottom;
				default: throw new Exception("GetObdelixLayout: The accordance not found.");
			}
		}

		private static object GetProperty(object target, string name) {
			PropertyInfo property = target == null ? null : target.GetType().GetProperty(name);
			return property == null ? null : property.GetValue(target, null);
		}

		/// <summary>
		/// The Excel main window whose caption holds the workbook's name; the active Excel main
		/// window when there is none.
		/// </summary>
		internal IntPtr HostHandleOf(object workbook) {
			IntPtr handle = IntPtr.Zero;
			string name = Convert.ToString(GetProperty(workbook, "Name"));
			if (!string.IsNullOrEmpty(name)) {
				handle = Utils.FindMainWindowInProcess(WindowsAPI.GetDesktopWindow(), name, ExcelWindowClassName, false);
			}
			if (handle == IntPtr.Zero) {
				handle = WindowsAPI.GetActiveWindow(ExcelWindowClassName);
			}
			return handle;
		}

		internal IntPtr ActiveHostHandle() {
			return HostHandleOf(GetProperty(excelApplication, "ActiveWorkbook"));
		}

		internal void TryShow(OBDELIXExcelTaskPane pane) {
			if (!pane.Visible) {
				DoShowForm(pane.Item, ActiveHostHandle());
			}
		}

		/// <summary>
		/// Shows the item's pane in the Excel window, creating it first. Items with an Unknown
		/// position, no class name or Enabled false are skipped, and so are panes a developer hid.
		/// </summary>
		internal void DoShowForm(OBDELIXExcelTaskPanesCollectionItem Item, IntPtr hostHandle) {
			if (Item.Position == OBDELIXExcelTaskPanePosition.Unknown || Item.TaskPaneClassName.Length == 0 || !Item.Enabled) {
				return;
			}
			try {
				AppWindowProperty property = new AppWindowProperty();
				Item.SetAppWindowProperty(hostHandle, property);
				if (property.WindowHandle == IntPtr.Zero) return;
				OBDELIXExcelTaskPane pane = Item.FindForm(hostHandle);
				if (pane == null) {
					pane = Item.CreateTaskPane(hostHandle);
					if (pane == null) {
						throw new Exception(String.Format("A {0} task pane has not been created.", Item.TaskPaneClassName));
					}
				}
				if (!pane.Visible && !pane.IsHiddenByDeveloper && !pane.Injected) {
					pane.ObdelixXLShow(property);
				}
			}
			catch (Exception exc) {
				ExceptionManager.ProcessError(exc, this, GetType().Name + "." + MethodBase.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// Panes whose Excel window went away are deleted before the items' panes are shown in the
		/// activated window.
		/// </summary>
		internal void DoWindowActivate(object workbook) {
			IntPtr hostHandle = HostHandleOf(workbook);
			for (int i = 0; i < Items.Count; i++) {
				Items[i].DeleteFormsForNotVisibleHostHandle();
			}
			if (hostHandle == IntPtr.Zero) return;
			for (int i = 0; i < Items.Count; i++) {
				DoShowForm(Items[i], hostHandle);
			}
		}

		/// <summary>
		/// Outside Excel the manager stays inert.
		/// </summary>
		internal void DoAddinInitialize() {
			try {
				if (addinModuleWrapper.HostType != (int)OBDELIXOfficeHostApp.ohaExcel) return;
				excelApplication = addinModuleWrapper.HostApplication;
				excelApplicationConnector = new ConnectionPointConnector(new ExcelApplicationEvents(this), excelApplication, new Guid("00024413-0000-0000-C000-000000000046"));
				DoWindowActivate(GetProperty(excelApplication, "ActiveWorkbook"));
			}
			catch (Exception exc) {
				ExceptionManager.ProcessError(exc, this, GetType().Name + "." + MethodBase.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// Every pane is hidden and deleted, then the component is disposed.
		/// </summary>
		internal void DoAddinBeginShutdown() {
			try {
				for (int i = 0; i < Items.Count; i++) {
					Items[i].HideAllForms();
					Items[i].DeleteAllForms();
				}
			}
			finally {
				Dispose();
			}
		}

		protected override void Dispose(bool disposing) {
			if (!disposed) {
				disposed = true;
				if (!DesignMode) {
					if (items != null) { items.Dispose(); items = null; }
					if (excelApplicationConnector != null) { excelApplicationConnector.Dispose(); excelApplicationConnector = null; }
					if (addinModuleConnector != null) { addinModuleConnector.Dispose(); addinModuleConnector = null; }
					if (addinModuleWrapper != null) { addinModuleWrapper.Dispose(); addinModuleWrapper = null; }
					excelApplication = null;
					callingAssembly = null;
				}
				base.Dispose(disposing);
			}
		}
	}

	/// <summary>
	/// The add-in module's events the Excel manager listens to.
	/// </summary>
	internal sealed class ExcelAddinEvents : IOBDELIXAddinModuleEvents {
		private readonly OBDELIXExcelTaskPanesManager manager;

		internal ExcelAddinEvents(OBDELIXExcelTaskPanesManager manager) {
			this.manager = manager;
		}

		public void AddinInitialize(object sender, EventArgs e) {
			manager.DoAddinInitialize();
		}

		public void AddinStartupComplete(object sender, EventArgs e) {
		}

		public void AddinBeginShutdown(object sender, EventArgs e) {
			manager.DoAddinBeginShutdown();
		}

		public void AddinFinalize(object sender, EventArgs e) {
		}
	}

	/// <summary>
	/// Excel's application events (AppEvents) the manager listens to.
	/// </summary>
	[ComVisible(true)]
	[Guid("00024413-0000-0000-C000-000000000046")]
	internal interface IExcelApplicationEvents {
		void WindowActivate(object Wb, object Wn);
	}

	internal sealed class ExcelApplicationEvents : IExcelApplicationEvents {
		private readonly OBDELIXExcelTaskPanesManager manager;

		internal ExcelApplicationEvents(OBDELIXExcelTaskPanesManager manager) {
			this.manager = manager;
		}

		public void WindowActivate(object Wb, object Wn) {
			manager.DoWindowActivate(Wb);
		}
	}
}
