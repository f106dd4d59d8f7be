using System;
using System.ComponentModel;
using System.Reflection;
using Microsoft.Win32;
using ObroVik.Extensions;

namespace ObroVik.WD {
	/// <summary>
	/// The base of a task pane shown in Word windows by an OBDELIXWordTaskPanesManager item.
	/// </summary>
	[DesignTimeVisible(false), ToolboxItem(false)]
	public class OBDELIXWordTaskPane : OBDELIXForm {
		private IntPtr hostHandle = IntPtr.Zero;
		private OBDELIXWordTaskPanesManager manager = null;
		private OBDELIXWordTaskPanesCollectionItem item = null;
		private bool isHiddenByDeveloper = false;

		public OBDELIXWordTaskPane() {
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.ShowInTaskbar = false;
			this.Name = "OBDELIXWordTaskPane";
		}

		/// <summary>
		/// The base initialisation comes before the manager and item are attached.
		/// </summary>
		internal void Initialize(OBDELIXWordTaskPanesManager formsManager, OBDELIXWordTaskPanesCollectionItem item) {
			this.Initialize();
			this.manager = formsManager;
			this.item = item;
		}

		internal void SetHostHandle(IntPtr hostHandle) {
			this.hostHandle = hostHandle;
		}

		/// <summary>
		/// The Word main window the pane belongs to.
		/// </summary>
		internal IntPtr HostHandle {
			get { return hostHandle; }
		}

		[Browsable(false)]
		public IntPtr CurrentWordWindowHandle {
			get { return hostHandle; }
		}

		[Browsable(false)]
		public OBDELIXWordTaskPanesManager WordTaskPanesManager {
			get { return manager; }
		}

		[Browsable(false)]
		public OBDELIXWordTaskPanesCollectionItem Item {
			get { return item; }
		}

		internal bool IsHiddenByDeveloper {
			get { return isHiddenByDeveloper; }
		}

		internal void MarkHiddenByDeveloper(bool value) {
			isHiddenByDeveloper = value;
		}

		/// <summary>
		/// A developer's Show clears the hidden mark and lets the manager embed the pane.
		/// </summary>
		public override void Show() {
			try {
				isHiddenByDeveloper = false;
				if (this.LockVisible) {
					this.Visible = true;
				}
				else if (manager != null) {
					manager.TryShow(this);
				}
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
			ObdelixWdHide(true);
		}

		/// <summary>
		/// Takes the pane out of its Word window. Word panes raise no events, so raiseEvents
		/// changes nothing.
		/// </summary>
		internal void ObdelixWdHide(bool raiseEvents) {
			try {
				if (!this.Visible) return;
				if (this.LockVisible) {
					this.Visible = false;
				}
				else {
					base.Hide();
				}
			}
			catch (Exception ex) {
				ExceptionManager.ProcessError(ex, this, GetType().Name + "." + MethodBase.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// Embeds the pane in the place the window properties name; without a manager or item
		/// nothing is shown.
		/// </summary>
		internal void ObdelixWdShow(AppWindowProperty appWindowProperty, bool raiseEvents) {
			try {
				if (manager == null || item == null) return;
				appWindowProperty.Caption = this.Text;
				this.InitProprties(appWindowProperty);
				this.ShowInternal();
			}
			catch (Exception ex) {
				ExceptionManager.ProcessError(ex, this, GetType().Name + "." + MethodBase.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// A pane being disposed is hidden first and forgets its manager, item and window.
		/// </summary>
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
		internal override bool IsDragDropAllowed() {
			return item != null && item.IsDragDropAllowed;
		}
		internal override bool IsExpandFromMinimizedState() {
			return item != null && item.RestoreFromMinimizedState;
		}
		internal override ObdelixInternalRegionState GetDefaultRegionState() {
			return item != null ? (ObdelixInternalRegionState)item.DefaultRegionState : ObdelixInternalRegionState.ssNormal;
		}
		internal override RegistryKey ObdelixLocalRegistryKey() {
			return manager != null ? manager.ObdelixLocalRegistryKey() : null;
		}
		/// <summary>
		/// Sizes are stored per docking position, under the add-in's key.
		/// </summary>
		internal override RegistryKey ObdelixRegistryKey() {
			return ObdelixLocalRegistryKey();
		}
		internal override string ObdelixLayoutKey() {
			return item != null ? item.Position.ToString() : "Unknown";
		}
		/// <summary>
		/// The last child index of the document area, so the pane docks before the documents,
		/// which fill what is left.
		/// </summary>
		internal override IntPtr PositionInZOrder {
			get { return new IntPtr(int.MaxValue); }
		}
	}
}
