using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.Win32;

namespace ObroVik.Extensions
{
	/// <summary>
	/// The base of every task pane. The host's pane manager gives it the window properties of its
	/// place (InitProprties) and ShowInternal embeds it in that app window: no longer top-level,
	/// without border, docked at the layout's edge; Visible and Injected are then true. Hide takes
	/// it out of the app window again. The host pane classes override the internal members to
	/// supply their item's settings and events.
	/// </summary>
	[System.ComponentModel.DesignTimeVisible(false), System.ComponentModel.ToolboxItem(false)]
	public partial class OBDELIXForm : Form
	{
		/// <summary>
		/// Appended to the layout key to name the registry value holding the region's size.
		/// </summary>
		internal const string SizeKeyValue = "Size";
		/// <summary>
		/// The wParam of the msgObdelixCommand a region's close button sends to the receiver
		/// window; lParam is the pane's handle.
		/// </summary>
		internal const int CloseButtonClickCommand = 1;

		internal AppWindowProperty fAppWindowProperty = new AppWindowProperty();
		internal ObdelixFormRegion fFormRegion;
		internal ObdelixTheme fTheme;
		internal ObdelixAppWindow fAppWindow;
		internal ObdelixContainer fContainer;
		internal ObdelixContainerPanePP fContainerPane;
		internal int fHostVersion;
		internal Color oldBackColor;

		private bool fLockVisible;
		private bool fLockedVisible;
		private bool fInjected;
		private bool fActive;
		private int fBorderSize;

		public OBDELIXForm()
		{
		}

		/// <summary>
		/// Creates the helper objects and remembers the design-time back colour.
		/// </summary>
		internal void Initialize()
		{
			this.CreateObdelixObjectInstances();
			this.oldBackColor = this.BackColor;
		}

		/// <summary>
		/// While LockVisible is set, Visible only records what is asked for and shows or hides
		/// nothing; the pane manager reads the answer back when it clears the lock.
		/// </summary>
		internal bool LockVisible
		{
			get { return fLockVisible; }
			set
			{
				fLockVisible = value;
				fLockedVisible = base.Visible;
			}
		}
		public new bool Visible
		{
			get { return fLockVisible ? fLockedVisible : base.Visible; }
			set
			{
				if (fLockVisible)
					fLockedVisible = value;
				else
					base.Visible = value;
			}
		}
		/// <summary>
		/// True while the pane is embedded in an app window.
		/// </summary>
		internal bool Injected
		{
			get { return fInjected; }
		}
		/// <summary>
		/// True while the input focus is inside the pane.
		/// </summary>
		internal bool Active
		{
			get { return fActive; }
		}
		internal int BorderSize
		{
			get { return fBorderSize; }
		}
		internal Border3DSide BorderSides
		{
			get { return Border3DSide.All; }
		}
		internal IntPtr ObdelixHandle
		{
			get { return this.Handle; }
		}

		internal ObdelixInternalRegionState GetRegionState()
		{
			if (fFormRegion == null)
				return ObdelixInternalRegionState.ssUnknown;
			return fFormRegion.State;
		}
		/// <summary>
		/// The state does not change while an event that locks it is being raised.
		/// </summary>
		internal void SetRegionState(ObdelixInternalRegionState state)
		{
			if (fFormRegion != null && !OBDELIXEventRaising.RegionStateLocked)
				fFormRegion.State = state;
		}

		/// <summary>
		/// With the theme in use the back colour follows the host version; otherwise it is left as
		/// designed.
		/// </summary>
		internal void UpdateColor(int hostVersion)
		{
			fHostVersion = hostVersion;
			if (this.UseOfficeThemeBackColor())
				this.BackColor = this.GetBackColor();
		}
		internal Color GetBackColor()
		{
			if (fTheme == null)
				return this.BackColor;
			return fTheme.GetBackColor(fHostVersion);
		}

		/// <summary>
		/// Takes over the window properties of the place the pane is to be shown in. A region
		/// border other than none gives a one-pixel frame.
		/// </summary>
		internal void InitProprties(AppWindowProperty appWindowProperty)
		{
			Utils.CopyAppWindowProperty(ref fAppWindowProperty, appWindowProperty);
			fHostVersion = appWindowProperty.HostVersion;
			fBorderSize = (appWindowProperty.RegionBorder == OBDELIXInternalRegionBorderStyle.ScpsbNone) ? 0 : 1;
		}

		/// <summary>
		/// Embeds the pane in the app window of its window properties and shows it there. The
		/// region takes the default state the first time and the size stored for the layout.
		/// </summary>
		internal void ShowInternal()
		{
			Control host = fAppWindow.Attach(fAppWindowProperty.WindowHandle);
			this.TopLevel = false;
			this.FormBorderStyle = FormBorderStyle.None;
			this.LoadLayoutSize();
			fFormRegion.UpdateCloseButton(fAppWindowProperty.CloseButton);
			fContainer.Insert(host, (OBDELIXWindowLayout)fAppWindowProperty.Layout, this.PositionInZOrder.ToInt32(), fAppWindowProperty.Splitter != 0);
			if (this.GetRegionState() == ObdelixInternalRegionState.ssUnknown)
				this.SetRegionState(this.GetDefaultRegionState());
			fInjected = true;
			base.Visible = true;
			fContainer.KeepSize();
		}

		public new virtual void Show()
		{
			base.Show();
		}
		/// <summary>
		/// An embedded pane is hidden and taken out of its app window.
		/// </summary>
		public new virtual void Hide()
		{
			base.Hide();
			if (fInjected)
			{
				fInjected = false;
				fActive = false;
				fContainer.Remove();
				fAppWindow.Detach();
			}
		}

		/// <summary>
		/// Raises OBDELIXPostMessageReceived later, from the message loop of the pane's thread.
		/// </summary>
		public void OBDELIXPostMessage(IntPtr wParam, IntPtr lParam)
		{
			this.BeginInvoke(new MethodInvoker(delegate { this.OnOBDELIXPostMessageReceived(wParam, lParam); }));
		}

		internal void SaveLayoutSize()
		{
			using (RegistryKey key = this.ObdelixRegistryKey())
			{
				if (key != null)
					key.SetValue(this.ObdelixLayoutKey() + SizeKeyValue, this.LayoutSize, RegistryValueKind.DWord);
			}
		}
		private void LoadLayoutSize()
		{
			using (RegistryKey key = this.ObdelixRegistryKey())
			{
				object size = key == null ? null : key.GetValue(this.ObdelixLayoutKey() + SizeKeyValue);
				if (size is int && (int)size > 0)
				{
					if (this.IsVerticalLayout)
						this.Width = (int)size;
					else
						this.Height = (int)size;
				}
			}
		}
		private bool IsVerticalLayout
		{
			get
			{
				OBDELIXWindowLayout layout = (OBDELIXWindowLayout)fAppWindowProperty.Layout;
				return layout == OBDELIXWindowLayout.Left || layout == OBDELIXWindowLayout.Right;
			}
		}
		private int LayoutSize
		{
			get { return this.IsVerticalLayout ? this.Width : this.Height; }
		}

		protected override void OnEnter(EventArgs e)
		{
			base.OnEnter(e);
			fActive = true;
			this.OnOBDELIXEnter();
		}
		protected override void OnLeave(EventArgs e)
		{
			base.OnLeave(e);
			fActive = false;
			this.OnOBDELIXLeave();
		}
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			if (fInjected)
				this.DrawBorder();
		}
		protected override void Dispose(bool disposing)
		{
			if (disposing && fInjected)
			{
				fInjected = false;
				fContainer.Remove();
			}
			base.Dispose(disposing);
		}

		#region members the host panes override
		internal virtual void CreateObdelixObjectInstances()
		{
			fFormRegion = new ObdelixFormRegion(this);
			fTheme = new ObdelixTheme();
			fAppWindow = new ObdelixAppWindow(this);
			fContainer = new ObdelixContainer(this);
		}
		internal virtual void OnOBDELIXEnter()
		{
		}
		internal virtual void OnOBDELIXLeave()
		{
		}
		internal virtual void OnOBDELIXPostMessageReceived(IntPtr wParam, IntPtr lParam)
		{
		}
		/// <summary>
		/// Returns true to let the splitter move.
		/// </summary>
		internal virtual bool OnOBDELIXSplitterMove(Size newSize)
		{
			return true;
		}
		internal virtual void OnDragOverMinimized(IDataObject dataObject, int keyState, Point pt, ref DragDropEffects effect, ref bool expand)
		{
		}
		internal virtual void SetDragItems(ref ArrayList ADragItems)
		{
		}
		internal virtual void GetDragLayoutParams(ref ObdelixDragLayoutParams lParams)
		{
		}
		internal virtual void SetDragForm(ObdelixItemType AItemType, OBDELIXWindowLayout ALayout)
		{
		}
		internal virtual bool IsDragDropAllowed()
		{
			return false;
		}
		internal virtual bool UseOfficeThemeBackColor()
		{
			return false;
		}
		internal virtual bool IsExpandFromMinimizedState()
		{
			return false;
		}
		internal virtual bool EnableOverDragMinimizeEvent()
		{
			return false;
		}
		/// <summary>
		/// The key shared by the panes of a host; the caller closes it.
		/// </summary>
		internal virtual RegistryKey ObdelixRegistryKey()
		{
			return null;
		}
		/// <summary>
		/// The key of the pane's add-in; the caller closes it.
		/// </summary>
		internal virtual RegistryKey ObdelixLocalRegistryKey()
		{
			return null;
		}
		internal virtual ObdelixInternalRegionState GetDefaultRegionState()
		{
			return ObdelixInternalRegionState.ssNormal;
		}
		/// <summary>
		/// Names the layout the pane is shown in, for the values stored per layout.
		/// </summary>
		internal virtual string ObdelixLayoutKey()
		{
			return "Unknown";
		}
		internal virtual void DrawBorder()
		{
		}
		/// <summary>
		/// The child index the pane takes among the app window's children.
		/// </summary>
		internal virtual IntPtr PositionInZOrder
		{
			get { return IntPtr.Zero; }
		}
		internal virtual void DoAppWindowProcessWM_PARENTNOTIFY(IntPtr hwnd, int uMsg, IntPtr wParam, IntPtr lParam)
		{
		}
		#endregion
	}
}
