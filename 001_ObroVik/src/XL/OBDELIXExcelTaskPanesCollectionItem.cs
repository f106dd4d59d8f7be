using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;
using System.Runtime.InteropServices;
using ObroVik.Extensions;

namespace ObroVik.XL {
	/// <summary>
	/// Names the OBDELIXExcelTaskPane class whose instances are shown in Excel windows and where.
	/// </summary>
	[ToolboxItem(false)]
	[DesignTimeVisible(false)]
	[ComVisible(false)]
	public sealed class OBDELIXExcelTaskPanesCollectionItem : Component {
		private bool disposed = false;
		private OBDELIXExcelTaskPanesCollection collection = null;
		private OBDELIXExcelTaskPanePosition position = OBDELIXExcelTaskPanePosition.Unknown;
		private OBDELIXExcelAllowedDropPositions allowedDropPositions = OBDELIXExcelAllowedDropPositions.Unknown;
		private OBDELIXExcelSplitter splitter = OBDELIXExcelSplitter.Standard;
		private string taskPaneClassName = "";
		private bool enabled = true;
		private bool useOfficeThemeForBackground = false;
		private readonly List<OBDELIXExcelTaskPane> taskPaneInstances = new List<OBDELIXExcelTaskPane>();

		public OBDELIXExcelTaskPanesCollectionItem() {
		}

		public OBDELIXExcelTaskPanesCollectionItem(IContainer container) {
			if (container != null) container.Add(this);
		}

		/// <summary>
		/// The item leaves its collection, which deletes its panes.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if (!disposed) {
				disposed = true;
				if (collection != null) collection.Remove(this);
				collection = null;
				DeleteAllForms();
				base.Dispose(disposing);
			}
		}

		[Browsable(false)]
		public OBDELIXExcelTaskPanesCollection Collection {
			get { return collection; }
		}

		/// <summary>
		/// Where the panes are embedded. Visible panes are hidden and shown again at the new place.
		/// </summary>
		[DefaultValue(OBDELIXExcelTaskPanePosition.Unknown)]
		public OBDELIXExcelTaskPanePosition Position {
			get { return position; }
			set {
				if (position == value) return;
				position = value;
				if (DesignMode || FormsManager == null) return;
				foreach (OBDELIXExcelTaskPane pane in taskPaneInstances.ToArray()) {
					if (!pane.Visible) continue;
					pane.ObdelixXLHide(true);
					FormsManager.TryShow(pane);
				}
			}
		}

		[DefaultValue(OBDELIXExcelAllowedDropPositions.Unknown)]
		public OBDELIXExcelAllowedDropPositions AllowedDropPositions {
			get { return allowedDropPositions; }
			set { allowedDropPositions = value; }
		}

		[DefaultValue(OBDELIXExcelSplitter.Standard)]
		public OBDELIXExcelSplitter Splitter {
			get { return splitter; }
			set { splitter = value; }
		}

		/// <summary>
		/// The class of the panes. Panes made from the old class are deleted.
		/// </summary>
		[DefaultValue("")]
		public string TaskPaneClassName {
			get { return taskPaneClassName; }
			set {
				if (Globals.CompareOBDELIXStrings(taskPaneClassName, value)) return;
				taskPaneClassName = value ?? "";
				if (DesignMode) return;
				DeleteAllForms();
			}
		}

		/// <summary>
		/// If false, no panes are created or shown; existing panes are deleted either way.
		/// </summary>
		[DefaultValue(true)]
		public bool Enabled {
			get { return enabled; }
			set {
				if (enabled == value) return;
				enabled = value;
				if (DesignMode) return;
				DeleteAllForms();
			}
		}

		/// <summary>
		/// If true, panes are painted in the Office theme's colour.
		/// </summary>
		[DefaultValue(false)]
		public bool UseOfficeThemeForBackground {
			get { return useOfficeThemeForBackground; }
			set { useOfficeThemeForBackground = value; }
		}

		/// <summary>
		/// The pane of the active Excel window, shown or hidden; null when it has none.
		/// </summary>
		[Browsable(false)]
		public OBDELIXExcelTaskPane TaskPaneInstance {
			get {
				if (DesignMode || FormsManager == null) return null;
				return FindForm(FormsManager.ActiveHostHandle());
			}
		}

		private OBDELIXExcelTaskPanesManager FormsManager {
			get { return collection != null ? collection.Owner : null; }
		}

		internal void SetCollection(OBDELIXExcelTaskPanesCollection collection) {
			this.collection = collection;
		}

		internal OBDELIXExcelTaskPane FindForm(IntPtr hostHandle) {
			foreach (OBDELIXExcelTaskPane pane in taskPaneInstances) {
				if (pane.HostHandle == hostHandle) return pane;
			}
			return null;
		}

		/// <summary>
		/// A name without a dot after its first character is taken from the add-in's assembly.
		/// </summary>
		internal string AssemblyTaskPaneClassName {
			get {
				return TaskPaneClassName.IndexOf(".") > 0 ? TaskPaneClassName
					: FormsManager.CallingAssembly.GetName().Name + "." + TaskPaneClassName;
			}
		}

		/// <summary>
		/// Null when the class is not found; a class that is no OBDELIXExcelTaskPane throws.
		/// </summary>
		internal OBDELIXExcelTaskPane CreateTaskPane(IntPtr hostHandle) {
			if (FormsManager.CallingAssembly == null) return null;
			object instance = FormsManager.CallingAssembly.CreateInstance(AssemblyTaskPaneClassName);
			if (instance == null) return null;
			OBDELIXExcelTaskPane pane = instance as OBDELIXExcelTaskPane;
			if (pane == null) throw new Exception("The form is not OBDELIXExcelTaskPane.");
			taskPaneInstances.Add(pane);
			pane.Initialize(FormsManager, this, hostHandle);
			return pane;
		}

		internal void SetAppWindowProperty(IntPtr hostHandle, AppWindowProperty property) {
			property.HostHandle = hostHandle;
			property.ItemType = (int)ObdelixItemType.XLWorkbook;
			property.WindowHandle = Utils.GetAppWindowHandle((int)FormsManager.ExcelVersion, ObdelixItemType.XLWorkbook, hostHandle);
			property.Layout = (int)FormsManager.GetObdelixLayout(this);
			property.HostVersion = (int)FormsManager.ExcelVersion;
			property.Splitter = (int)Splitter;
			property.RegionBorder = OBDELIXInternalRegionBorderStyle.FixedSingle;
		}

		internal void HideAllForms() {
			foreach (OBDELIXExcelTaskPane pane in taskPaneInstances.ToArray()) {
				pane.ObdelixXLHide(true);
			}
		}

		internal void DeleteAllForms() {
			DeleteForms(pane => true);
		}

		/// <summary>
		/// Panes whose Excel window is no longer visible are deleted.
		/// </summary>
		internal void DeleteFormsForNotVisibleHostHandle() {
			DeleteForms(pane => !WindowsAPI.IsWindowVisible(pane.HostHandle));
		}

		private void DeleteForms(Predicate<OBDELIXExcelTaskPane> match) {
			try {
				foreach (OBDELIXExcelTaskPane pane in taskPaneInstances.ToArray()) {
					if (!match(pane)) continue;
					taskPaneInstances.Remove(pane);
					pane.Dispose();
				}
			}
			catch (Exception e) {
				ExceptionManager.ProcessError(e, this, GetType().Name + "." + MethodBase.GetCurrentMethod().Name);
			}
		}
	}
}
