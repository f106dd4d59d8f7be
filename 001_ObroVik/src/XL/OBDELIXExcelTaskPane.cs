using System;
using System.ComponentModel;
using System.Reflection;
using ObroVik.Extensions;

namespace ObroVik.XL {
	/// <summary>
	/// The base of a task pane shown in Excel windows by an OBDELIXExcelTaskPanesManager item.
	/// </summary>
	[DesignTimeVisible(false), ToolboxItem(false)]
	public class OBDELIXExcelTaskPane : OBDELIXForm {
		private IntPtr hostHandle = IntPtr.Zero;
		private OBDELIXExcelTaskPanesManager manager = null;
		private OBDELIXExcelTaskPanesCollectionItem item = null;
		private bool isHiddenByDeveloper = false;

		public OBDELIXExcelTaskPane() {
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.ShowInTaskbar = false;
			this.Name = "OBDELIXExcelTaskPane";
		}

		internal void Initialize(OBDELIXExcelTaskPanesManager formsManager, OBDELIXExcelTaskPanesCollectionItem item, IntPtr hostHandle) {
			this.Initialize();
			this.manager = formsManager;
			this.item = item;
			this.hostHandle = hostHandle;
			this.UpdateColor((int)formsManager.ExcelVersion);
		}

		/// <summary>
		/// The Excel main window the pane belongs to.
		/// </summary>
		internal IntPtr HostHandle {
			get { return hostHandle; }
		}

		[Browsable(false)]
		public OBDELIXExcelTaskPanesCollectionItem Item {
			get { return item; }
		}

		internal bool IsHiddenByDeveloper {
			get { return isHiddenByDeveloper; }
		}

		/// <summary>
		/// A developer's Show clears the hidden mark and lets the manager embed the pane.
		/// </summary>
		public override void Show() {
			try {
				isHiddenByDeveloper = false;
				if (manager != null) manager.TryShow(this);
			}
			catch (Exception ex) {
				ExceptionManager.ProcessError(ex, this, GetType().Name + "." + MethodBase.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// A developer's Hide keeps the manager from showing the pane again on activation.
		/// </summary>
		public override void Hide() {
			isHiddenByDeveloper = true;
			ObdelixXLHide(true);
		}

		/// <summary>
		/// Takes the pane out of its Excel window. Excel panes raise no events, so raiseEvents
		/// changes nothing.
		/// </summary>
		internal void ObdelixXLHide(bool raiseEvents) {
			if (this.Visible) base.Hide();
		}

		internal void ObdelixXLShow(AppWindowProperty appWindowProperty) {
			try {
				appWindowProperty.Caption = this.Text;
				this.InitProprties(appWindowProperty);
				this.ShowInternal();
			}
			catch (Exception ex) {
				ExceptionManager.ProcessError(ex, this, GetType().Name + "." + MethodBase.GetCurrentMethod().Name);
			}
		}

		protected override void Dispose(bool disposing) {
			if (!this.DesignMode) {
				if (this.Visible) base.Hide();
				manager = null;
				item = null;
				hostHandle = IntPtr.Zero;
			}
			base.Dispose(disposing);
		}

		internal override bool UseOfficeThemeBackColor() {
			return item != null && item.UseOfficeThemeForBackground;
		}
		/// <summary>
		/// The last child index of XLDESK, so the pane docks before the workbooks.
		/// </summary>
		internal override IntPtr PositionInZOrder {
			get { return new IntPtr(int.MaxValue); }
		}
	}
}
