/*
 * Implements a borderless task pane form that is tied to a PowerPoint host window, with its
 * placement and options read from an OBDELIXPowerPointTaskPanesCollectionItem. Initialize must
 * supply the manager and the item first, because the show routine, the RegionState property and
 * the drag-and-drop overrides all read them. A public Show clears the developer-hidden flag and
 * asks the manager to TryShow the pane. ObdelixPPShow raises the Before-show event while
 * LockVisible is set, so a handler's Hide or Show only flips Visible; it then reads Visible back
 * to decide whether to run ShowInternal and raise After-show. Hide and Dispose both go through
 * ObdelixPPHide. Every event is raised inside an OBDELIXEventRaising scope, and handler exceptions
 * are sent to an exception manager or the log rather than to the caller.
 */
namespace ObroVik.PP {
	#region OBDELIXPowerPointTaskPane
	/// <summary>
	/// The drag, region-state and style overrides below read Item without a null check, so they
	/// assume Initialize has already stored a collection item.
	/// </summary>
	[System.ComponentModel.DesignTimeVisible(false), System.CLSCompliant(true),
	System.ComponentModel.ToolboxItem(false)]
	public class OBDELIXPowerPointTaskPane : ObroVik.Extensions.OBDELIXForm {

		/// <summary>
		/// A splitter-move handler may set Cancel on the arguments; OnOBDELIXSplitterMove turns
		/// that into a false result, which vetoes the new size.
		/// </summary>
		public delegate void OBDELIXSplitterMoveEventHandler(object sender, OBDELIXPowerPointTaskPane.OBDELIXSplitterMoveEventArgs e);

		/// <summary>
		/// A handler may change Effect and Expand on the arguments; OnDragOverMinimized copies both
		/// back into its ref parameters once every handler has run.
		/// </summary>
		[System.Runtime.InteropServices.ComVisible(false)]
		public delegate void DragOverMinimized_EventHandler(object sender, OBDELIXPowerPointTaskPane.OBDELIXDragOverMinimizedEventArgs e);

		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Set by SetHostHandle and returned by both CurrentPowerPointWindowHandle and HostHandle;
		/// it is IntPtr.Zero before the first call and again after Dispose.
		/// </summary>
		private System.IntPtr hostHandle = System.IntPtr.Zero;
		/// <summary>
		/// Both references are null until Initialize runs and again after Dispose; PowerPointAppObj
		/// and AddinModule return null while manager is null.
		/// </summary>
		private OBDELIXPowerPointTaskPanesCollectionItem item = null;
		private OBDELIXPowerPointTaskPanesManager manager = null;
		/// <summary>
		/// Holds "Unknown" until UpdateObdelixLayoutKey replaces it with the name of Item.Position;
		/// ObdelixLayoutKey returns the current value to the base form.
		/// </summary>
		internal string obdelixLayoutKey = "Unknown";
		/// <summary>
		/// Set in a finally block, so base.OnLoad runs at most once even if that first call throws.
		/// </summary>
		private bool wasLoad = false;
		/// <summary>
		/// Set to true by the public Hide and to false by the public Show, and written directly
		/// through MarkHiddenByDeveloper; it only records the request and is not the same as
		/// Visible.
		/// </summary>
		private bool isHiddenByDeveloper = false;

		// event handlers
		private OBDELIXBeforeTaskPaneShowEventHandler OBDELIXBeforeTaskPaneShowEvent;
		private OBDELIXAfterTaskPaneShowEventHandler OBDELIXAfterTaskPaneShowEvent;
		private OBDELIXAfterTaskPaneHideEventHandler OBDELIXAfterTaskPaneHideEvent;
		private OBDELIXEnterEventHandler OBDELIXEnterEvent;
		private OBDELIXLeaveEventHandler OBDELIXLeaveEvent;
		private OBDELIXPostMessageReceivedEventHandler OBDELIXPostMessageEvent;
		private OBDELIXCloseButtonClickEventHandler OBDELIXCloseButtonClickEvent;
		private OBDELIXSplitterMoveEventHandler OBDELIXSplitterMoveEvent;
		private DragOverMinimized_EventHandler OBDELIXDragOverMinimizedEvent;

		#region OBDELIXSplitterMoveEventArgs
		/// <summary>
		/// Carries the region size proposed by a splitter drag. The empty Dispose exists only so
		/// the raiser can wrap the instance in a using block.
		/// </summary>
		public class OBDELIXSplitterMoveEventArgs: System.IDisposable {
			private System.Drawing.Size newRegionSize = new System.Drawing.Size();
			private bool cancel = false;

			public System.Drawing.Size NewRegionSize {
				get { return this.newRegionSize; }
			}
			public bool Cancel {
				get { return this.cancel; }
				set { this.cancel = value; }
			}
			/// <summary>
			/// Internal, so only this assembly creates the arguments; OnOBDELIXSplitterMove always
			/// passes false for ACancel.
			/// </summary>
			internal OBDELIXSplitterMoveEventArgs(System.Drawing.Size ARegionSize, bool ACancel) {
				this.newRegionSize = ARegionSize;
				this.cancel = ACancel;
			}
			#region IDisposable Members
			void System.IDisposable.Dispose() {
			}
			#endregion
		}
		#endregion
		
		#region OBDELIXDragOverMinimizedEventArgs
		/// <summary>
		/// Extends the standard drag arguments with Expand, an output flag that a handler sets to
		/// ask for the minimized pane to expand.
		/// </summary>
		public class OBDELIXDragOverMinimizedEventArgs: System.Windows.Forms.DragEventArgs, System.IDisposable {
			private bool _expand = false;
			public bool Expand {
				get { return this._expand; }
				set { this._expand = value; }
			}
			/// <summary>
			/// The first six arguments go straight to DragEventArgs, whose settable Effect is read
			/// back after the handlers have run.
			/// </summary>
			internal OBDELIXDragOverMinimizedEventArgs(System.Windows.Forms.IDataObject data, int keyState, int x, int y, 
				System.Windows.Forms.DragDropEffects allowedEffect, System.Windows.Forms.DragDropEffects effect, bool expand)
				: base (data, keyState, x, y, allowedEffect, effect) {
				this._expand = expand;
			}
			#region IDisposable Members
			void System.IDisposable.Dispose() {
			}
			#endregion
		}
		#endregion

		public OBDELIXPowerPointTaskPane() {
			this.InitializeComponent();
		}
		/// <summary>
		/// In design mode only the base disposal runs. Otherwise the pane is hidden first, while
		/// Item and manager are still set, and then every reference is released.
		/// </summary>
		protected override void Dispose(bool disposing) {
            Log.AddMessage(string.Format("OBDELIXPowerPointTaskPane.Dispose({0})", disposing));
			if (this.DesignMode) {
				base.Dispose(disposing);
			}
			else {
				// This goes through the overridden Hide, so disposing a visible pane can raise
				// OBDELIXAfterTaskPaneHide and leaves isHiddenByDeveloper set to true.
				if (this.Visible)
					this.Hide();

				this.ReleaseFormsManager();
				this.ReleaseItem();
				this.ReleaseHostHandle();
				this.ReleasePowerPointObjects();
				this.ReleaseCollection();
				// The designer container is disposed only on an explicit Dispose, not from a
				// finalizer, and it is nulled so a second call skips it.
				if (disposing) 
					if (components != null) {
						components.Dispose();
						components = null;
					}

				base.Dispose(disposing);
			}
		}
		private void SetPowerPointObjects(ObroVik.PP.PowerPointContextArgs contextArgs) {
		}
		private void ReleasePowerPointObjects() {
		}
		private OBDELIXPowerPointCachedTaskPanesCollection collection = null;
		/// <summary>
		/// Stores the cached-collection reference; ReleaseCollection clears it during Dispose.
		/// </summary>
		internal void SetCollection(OBDELIXPowerPointCachedTaskPanesCollection collection) {
			this.collection = collection;
		}
		private void ReleaseCollection() {
			this.collection = null;
		}
		/// <summary>
		/// Calls the parameterless Initialize first, then stores the manager and the item.
		/// ObdelixPPShow returns early while either of them is null.
		/// </summary>
		internal void Initialize(OBDELIXPowerPointTaskPanesManager formsManager, OBDELIXPowerPointTaskPanesCollectionItem item) {
			this.Initialize();
			this.SetFormsManager(formsManager);
			this.SetItem(item);
		}
		/// <summary>
		/// Copies the given window properties into fAppWindowProperty. Its WindowHandle is what
		/// SetDragItems registers and what the WM_PARENTNOTIFY handler matches against.
		/// </summary>
		internal void SetContext(PowerPointContextArgs contextArgs, ObroVik.Extensions.AppWindowProperty appWindowProperty) {
			this.SetPowerPointObjects(contextArgs);
			ObroVik.Extensions.Utils.CopyAppWindowProperty(ref this.fAppWindowProperty, appWindowProperty);
		}
		private void ReleaseContext() {
			this.ReleasePowerPointObjects();
		}
		internal void SetHostHandle(System.IntPtr hostHandle) {
			this.hostHandle = hostHandle;
		}
		private void ReleaseHostHandle() {
			this.hostHandle = System.IntPtr.Zero;
		}
		private void SetFormsManager(OBDELIXPowerPointTaskPanesManager formsManager) {
			this.manager = formsManager;
		}
		private void ReleaseFormsManager() {
			this.manager = null;
		}
		private void SetItem(OBDELIXPowerPointTaskPanesCollectionItem item) {
			this.item = item;
		}
		private void ReleaseItem() {
			this.item = null;
		}
		/// <summary>
		/// Sets up a borderless, scrollable form that is kept off the taskbar, starting at a 292 by
		/// 266 client size until the host positions it.
		/// </summary>
		private void InitializeComponent() {
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.AutoScroll = true;
			this.BackColor = System.Drawing.SystemColors.Control;
			this.ClientSize = new System.Drawing.Size(292, 266);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.Name = "OBDELIXPowerPointTaskPane";
			this.ShowInTaskbar = false;
			this.Text = "OBDELIXPowerPointTaskPane";
		}

		/// <summary>
		/// Hidden from the property grid; it returns IntPtr.Zero until SetHostHandle has been
		/// called.
		/// </summary>
		[System.ComponentModel.Browsable(false)]
		public System.IntPtr CurrentPowerPointWindowHandle {
			get { 
				return this.hostHandle; 
			}
		}

		public override void Show() {
			try {
                Log.AddMessage("OBDELIXPowerPointTaskPane.Show");
				// The flag is cleared before the manager decides anything, so it reflects the
				// request even if TryShow declines to show the pane.
				this.isHiddenByDeveloper = false;
				// Inside a Before-show handler this only sets Visible, which ObdelixPPShow reads back;
				// otherwise the manager decides where and whether to show the pane.
				if (this.LockVisible) {
					this.Visible = true;
				}
				else {
					// The manager is null before Initialize, and the resulting exception is caught
					// below and passed to ExceptionManager.ProcessError.
					this.PowerPointTaskPanesManager.TryShow(this);
				}
			}
			catch (System.Exception ex) {
				ObroVik.Extensions.ExceptionManager.ProcessError(ex, this, 
					this.GetType().Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name);
			}
		}
		/// <summary>
		/// The flag is set even when the pane is already hidden, because ObdelixPPHide returns
		/// early in that case; passing true lets the after-hide event fire.
		/// </summary>
		public override void Hide() {
			this.isHiddenByDeveloper = true;
			this.ObdelixPPHide(true);
		}
		public void OBDELIXPostMessage(System.IntPtr wParam, System.IntPtr lParam) {
			base.OBDELIXPostMessage(wParam, lParam);
		}
		#region properties
		[System.ComponentModel.Browsable(false), System.ComponentModel.Description("Returns a reference to the Word.Application in the context of which the add-in works.")]
		public object PowerPointAppObj {
			// Forwards to the manager and returns null instead of throwing when there is no
			// manager.
			get {
				if (this.manager != null)
					return this.manager.PowerPointAppObj;
				else
					return null;
			}
		}
		[System.ComponentModel.Description("Returns a reference to the PowerPoint Forms Manager")]
		[System.ComponentModel.Browsable(false)]
		public OBDELIXPowerPointTaskPanesManager PowerPointTaskPanesManager {
			get {
				return this.manager;
			}
		}
		[System.ComponentModel.Browsable(false), System.ComponentModel.Description("Returns the add-in module.")]
		public object AddinModule {
			get {
				if (this.manager != null)
					return this.manager.AddinModule;
				else
					return null;
			}
		}
		[System.ComponentModel.Browsable(false), System.ComponentModel.Description("Returns a reference to the item of the OBDELIXPowerPointTaskPanesManager.Items collection that controls the form.")]
		public OBDELIXPowerPointTaskPanesCollectionItem Item {
			get {
				return this.item;
			}
		}
		[System.ComponentModel.Browsable(false), System.ComponentModel.Description("Returns or sets the state of a region for a visible OBDELIXPowerPointTaskPane.")]
		public OBDELIXRegionState RegionState {
			// When the base form reports ssUnknown, the item's default state is used. Any other
			// state is cast between the two enums, which relies on them sharing numeric values;
			// the setter casts the other way.
			get {
				ObroVik.Extensions.ObdelixInternalRegionState state = 
					this.GetRegionState();
				if (state == ObroVik.Extensions.ObdelixInternalRegionState.ssUnknown)
					return this.Item.DefaultRegionState;
				else
					return (OBDELIXRegionState)state;
			}
			set {
				this.SetRegionState((ObroVik.Extensions.ObdelixInternalRegionState)value);
			}
		}
		#endregion
		#region Events
		[System.ComponentModel.Category("ObroVik"), 
		System.ComponentModel.Description("Occurs before the OBDELIXPowerPointTaskPane is displayed.")]
		public event OBDELIXBeforeTaskPaneShowEventHandler OBDELIXBeforeTaskPaneShow {
			// MethodImplOptions.Synchronized makes each add and remove lock the instance, so
			// concurrent subscriptions don't lose updates to the backing delegate; every event
			// below follows this pattern.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add {
				this.OBDELIXBeforeTaskPaneShowEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove {
				this.OBDELIXBeforeTaskPaneShowEvent -= value;
			}
		}
		/// <summary>
		/// Does nothing without subscribers. The two show events open their OBDELIXEventRaising
		/// scope with AvailableRegionState, while the hide, enter, leave, message, close, splitter
		/// and drag events use LockRegionState. The using block closes the scope even if a handler
		/// throws.
		/// </summary>
		private void OnOBDELIXBeforeFormShow(OBDELIXBeforeTaskPaneShowEventArgs e) {
			if (this.OBDELIXBeforeTaskPaneShowEvent != null) {
				try {
					using (new ObroVik.Extensions.OBDELIXEventRaising("OBDELIXBeforeTaskPaneShow", ObroVik.Extensions.EventOptions.AvailableRegionState))
					{
						this.OBDELIXBeforeTaskPaneShowEvent(this, e);
					}
				}
				catch (System.Exception ex) {
					// The context string is the runtime type name plus the method name, so in a
					// class derived from this pane and named MyPane it reads
					// "MyPane.OnOBDELIXBeforeFormShow".
					ObroVik.Extensions.ExceptionManager.ProcessError(ex, this, 
						this.GetType().Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name);
				}
			}
		}
		[System.ComponentModel.Category("ObroVik"), 
		System.ComponentModel.Description("Occurs after the OBDELIXPowerPointTaskPane is displayed.")]
		public event OBDELIXAfterTaskPaneShowEventHandler OBDELIXAfterTaskPaneShow {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add {
				this.OBDELIXAfterTaskPaneShowEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove {
				this.OBDELIXAfterTaskPaneShowEvent -= value;
			}
		}
		private void OnOBDELIXAfterFormShow(OBDELIXAfterTaskPaneShowEventArgs e) {
			if (this.OBDELIXAfterTaskPaneShowEvent != null) {
				try {
					using (new ObroVik.Extensions.OBDELIXEventRaising("OBDELIXAfterTaskPaneShow", ObroVik.Extensions.EventOptions.AvailableRegionState))
					{
						this.OBDELIXAfterTaskPaneShowEvent(this, e);
					}
				}
				catch (System.Exception ex) {
					ObroVik.Extensions.ExceptionManager.ProcessError(ex, this, 
						this.GetType().Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name);
				}
			}
		}
		[System.ComponentModel.Category("ObroVik"), 
		System.ComponentModel.Description("Occurs just after the OBDELIXPowerPointTaskPane is hidded.")]
		public event OBDELIXAfterTaskPaneHideEventHandler OBDELIXAfterTaskPaneHide {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add {
				this.OBDELIXAfterTaskPaneHideEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove {
				this.OBDELIXAfterTaskPaneHideEvent -= value;
			}
		}
		/// <summary>
		/// Called only from ObdelixPPHide, after base.Hide and ReleasePowerPointObjects, so
		/// handlers see a pane that is already hidden.
		/// </summary>
		private void OnOBDELIXAfterFormHide(OBDELIXAfterTaskPaneHideEventArgs e) {
			if (this.OBDELIXAfterTaskPaneHideEvent != null) {
				try {
					using (new ObroVik.Extensions.OBDELIXEventRaising("OBDELIXAfterTaskPaneHide", ObroVik.Extensions.EventOptions.LockRegionState))
					{
						this.OBDELIXAfterTaskPaneHideEvent(this, e);
					}
				}
				catch (System.Exception ex) {
					ObroVik.Extensions.ExceptionManager.ProcessError(ex, this, 
						this.GetType().Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name);
				}
			}
		}
		[System.ComponentModel.Category("ObroVik"), 
		System.ComponentModel.Description("Occurs when the task pane is entered.")]
		public event OBDELIXEnterEventHandler OBDELIXEnter {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add {
				this.OBDELIXEnterEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove {
				this.OBDELIXEnterEvent -= value;
			}
		}
		/// <summary>
		/// A new argument object is created and disposed for each raise. Unlike the show and hide
		/// raisers, handler exceptions here are only written to the log with their message, stack
		/// trace and source.
		/// </summary>
		internal override void OnOBDELIXEnter() {
			if (this.OBDELIXEnterEvent != null) {
				try {
					using (OBDELIXEnterEventArgs arguments = new OBDELIXEnterEventArgs())
					using (new ObroVik.Extensions.OBDELIXEventRaising("OBDELIXEnter", ObroVik.Extensions.EventOptions.LockRegionState))
					{
						this.OBDELIXEnterEvent(this, arguments);
					}
				}
				catch (System.Exception ex) {
					Log.AddException("OnOBDELIXEnter: " + ex.Message, ex.StackTrace + " " + ex.Source);
				}
			}
		}
		[System.ComponentModel.Category("ObroVik"), 
		System.ComponentModel.Description("Occurs when the input focus leaves the task pane.")]
		public event OBDELIXLeaveEventHandler OBDELIXLeave {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add {
				this.OBDELIXLeaveEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove {
				this.OBDELIXLeaveEvent -= value;
			}
		}
		internal override void OnOBDELIXLeave() {
			if (this.OBDELIXLeaveEvent != null) {
				try {
					using (OBDELIXLeaveEventArgs arguments = new OBDELIXLeaveEventArgs())
					using (new ObroVik.Extensions.OBDELIXEventRaising("OBDELIXLeave", ObroVik.Extensions.EventOptions.LockRegionState))
					{
						this.OBDELIXLeaveEvent(this, arguments);
					}
				}
				catch (System.Exception ex) {
					Log.AddException("OnOBDELIXLeave: " + ex.Message, ex.StackTrace + " " + ex.Source);
				}
			}
		}
		[System.ComponentModel.Description("Occurs after the OBDELIXPostMessage method is called."), System.ComponentModel.Category("ObroVik")]
		public event OBDELIXPostMessageReceivedEventHandler OBDELIXPostMessageReceived {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add {
				this.OBDELIXPostMessageEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove {
				this.OBDELIXPostMessageEvent -= value;
			}
		}
		/// <summary>
		/// The argument object exposes the wParam and lParam values unchanged; handler exceptions
		/// are only logged.
		/// </summary>
		internal override void OnOBDELIXPostMessageReceived(System.IntPtr wParam, System.IntPtr lParam) {
			if (this.OBDELIXPostMessageEvent != null) {
				try {
					using (OBDELIXPostMessageReceivedEventArgs arguments = new OBDELIXPostMessageReceivedEventArgs(wParam, lParam))
					using (new ObroVik.Extensions.OBDELIXEventRaising("OBDELIXPostMessageReceived", ObroVik.Extensions.EventOptions.LockRegionState))
					{
						this.OBDELIXPostMessageEvent(this, arguments);
					}
				}
				catch (System.Exception ex) {
					Log.AddException("OnOBDELIXPostMessageEvent: " + ex.Message, ex.StackTrace + " " + ex.Source);
				}
			}
		}
		[System.ComponentModel.Description("Occurs when the user clicks on the Close button."), System.ComponentModel.Category("ObroVik")]
		public event OBDELIXCloseButtonClickEventHandler OBDELIXCloseButtonClick {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add {
				this.OBDELIXCloseButtonClickEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove {
				this.OBDELIXCloseButtonClickEvent -= value;
			}
		}
		/// <summary>
		/// The caller creates and owns args and does not have them disposed here, so after the
		/// handlers return it can still read the CloseForm and DisableItem values they set.
		/// </summary>
		internal void OnOBDELIXCloseButtonClick(OBDELIXCloseButtonClickEventArgs args) {
			if (this.OBDELIXCloseButtonClickEvent != null) {
				try {
					using (new ObroVik.Extensions.OBDELIXEventRaising("OBDELIXCloseButtonClick", ObroVik.Extensions.EventOptions.LockRegionState))
					{
						this.OBDELIXCloseButtonClickEvent(this, args);
					}
				}
				catch (System.Exception ex) {
					ObroVik.Extensions.ExceptionManager.ProcessError(ex, this, 
						this.GetType().Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name);
				}
			}
		}
		[System.ComponentModel.Category("ObroVik"), 
		System.ComponentModel.Description("Occurs when the user drags the splitter.")]
		public event OBDELIXSplitterMoveEventHandler OBDELIXSplitterMove {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add {
				this.OBDELIXSplitterMoveEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove {
				this.OBDELIXSplitterMoveEvent -= value;
			}
		}
		/// <summary>
		/// Returns true to accept the new size. result starts as true, so if a handler throws, the
		/// move is still allowed. With no subscribers the base form decides.
		/// </summary>
		internal override bool OnOBDELIXSplitterMove(System.Drawing.Size newSize) {
			if (this.OBDELIXSplitterMoveEvent != null)
			{
				bool result = true;
				try {
					using (OBDELIXSplitterMoveEventArgs args = new OBDELIXSplitterMoveEventArgs(newSize, false))
					{
						using (new ObroVik.Extensions.OBDELIXEventRaising("OBDELIXSplitterMove", ObroVik.Extensions.EventOptions.LockRegionState))
						{
							this.OBDELIXSplitterMoveEvent(this, args);
						}
						// Cancel is read after the raising scope has closed but before the
						// arguments are disposed. For example, a handler that sets Cancel to true
						// makes this method return false.
						result = !args.Cancel;
					}
				}
				catch (System.Exception ex) {
					ObroVik.Extensions.ExceptionManager.ProcessError(ex, this, 
						this.GetType().Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name);
				}
				return result;
			}
			else
				return base.OnOBDELIXSplitterMove(newSize);
		}

		[System.ComponentModel.Category("ObroVik"),
		System.ComponentModel.Description("Occurs when an object is dragged over the OBDELIXPowerPointTaskPane and the OBDELIXPowerPointTaskPane is minimised.")]
		public event OBDELIXPowerPointTaskPane.DragOverMinimized_EventHandler OBDELIXDragOverMinimized {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add {
				this.OBDELIXDragOverMinimizedEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove {
				this.OBDELIXDragOverMinimizedEvent -= value;
			}
		}

		/// <summary>
		/// The handlers are always offered DragDropEffects.Move as the allowed effect. The caller's
		/// effect and expand are passed in and overwritten only after every handler has returned,
		/// so a throwing handler leaves both unchanged. Exceptions here go to
		/// OBDELIXExceptionManager.DoError.
		/// </summary>
		internal override void OnDragOverMinimized(System.Windows.Forms.IDataObject dataObject, int keyState, System.Drawing.Point pt, ref System.Windows.Forms.DragDropEffects effect, ref bool expand) {
			if (this.OBDELIXDragOverMinimizedEvent != null) {
				try {
					using (OBDELIXDragOverMinimizedEventArgs arguments = new OBDELIXDragOverMinimizedEventArgs(dataObject, keyState, 
							pt.X, pt.Y, System.Windows.Forms.DragDropEffects.Move, effect, expand))
					{
						using (new ObroVik.Extensions.OBDELIXEventRaising("OBDELIXDragOverMinimized", ObroVik.Extensions.EventOptions.LockRegionState))
						{
							this.OBDELIXDragOverMinimizedEvent(this, arguments);
						}
						effect = arguments.Effect;
						expand = arguments.Expand;
					}
				}
				catch (System.Exception ex) {
					ObroVik.Extensions.OBDELIXExceptionManager.DoError(ex, this, 
						this.GetType().Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name);
				}
			}
		}
		#endregion
		/// <summary>
		/// Gives the enum member name, the same string form that UpdateObdelixLayoutKey stores in
		/// obdelixLayoutKey.
		/// </summary>
		internal static string GetPositionKey(OBDELIXPowerPointTaskPanePosition Position) {
			return Position.ToString();
		}
		/// <summary>
		/// Adds one drop target only when every bit of AllowedDropPosition is set in
		/// Item.AllowedDropPositions and a host window handle is known. For example, with
		/// AllowedDropPositions equal to Top|Left, a call for Bottom gives (Top|Left)&amp;Bottom =
		/// 0, which is not Bottom, so no target is added, while a call for Left adds one.
		/// </summary>
		private void SetDragItems(ref System.Collections.ArrayList ADragItems, ObroVik.Extensions.DragWindowLayouts dragWindowLayouts, OBDELIXPowerPointAllowedDropPositions AllowedDropPosition)
		{
			if ((this.Item.AllowedDropPositions & AllowedDropPosition) == AllowedDropPosition) {
				System.IntPtr hwnd = this.fAppWindowProperty.WindowHandle;
				if (hwnd != System.IntPtr.Zero) {
					ObroVik.Extensions.ObdelixDragItemParams dip = new ObroVik.Extensions.ObdelixDragItemParams();
					dip.Disabled = false;
					dip.DragLayout = dragWindowLayouts;
					dip.ItemType = ObroVik.Extensions.ObdelixItemType.PPMain;
					dip.ItemHandle = hwnd;
					dip.Reserved = System.IntPtr.Zero;
					ADragItems.Add(dip);
				}
			}
		}

		/// <summary>
		/// Adds nothing while the pane is hidden or drag-and-drop is off. Otherwise candidate
		/// targets are appended in the order Bottom, Top, Left, Right, and the private overload
		/// filters each one.
		/// </summary>
		internal override void SetDragItems(ref System.Collections.ArrayList ADragItems)
		{
			if (!this.Visible) return;
			if (!this.Item.IsDragDropAllowed) return;
			using (new PowerPointContextArgs(this.PowerPointTaskPanesManager))
			{
			}
			this.SetDragItems(ref ADragItems, ObroVik.Extensions.DragWindowLayouts.Bottom, OBDELIXPowerPointAllowedDropPositions.Bottom);
			this.SetDragItems(ref ADragItems, ObroVik.Extensions.DragWindowLayouts.Top, OBDELIXPowerPointAllowedDropPositions.Top);
			this.SetDragItems(ref ADragItems, ObroVik.Extensions.DragWindowLayouts.Left, OBDELIXPowerPointAllowedDropPositions.Left);
			this.SetDragItems(ref ADragItems, ObroVik.Extensions.DragWindowLayouts.Right, OBDELIXPowerPointAllowedDropPositions.Right);
		}

		/// <summary>
		/// Marks the layout as disabled when the manager rejects it for this item. The size prefers
		/// the host's current measured size for that layout; when GetSize returns 0 or less, the
		/// manager's stored size for the mapped position is used instead.
		/// </summary>
		internal override void GetDragLayoutParams(ref ObroVik.Extensions.ObdelixDragLayoutParams lParams) {
			if (!this.Visible) return;
			if (!this.Item.IsDragDropAllowed) return;
			lParams.Disabled = !this.PowerPointTaskPanesManager.CheckAllowedDropPosition(this.Item, lParams.Layout);
			OBDELIXPowerPointTaskPanePosition position = this.PowerPointTaskPanesManager.GetPosition(lParams.ItemType, lParams.Layout);
			int size = ObroVik.Extensions.Utils.GetSize(lParams.AppHandle, lParams.Layout);
			if (size > 0) {
				lParams.LayoutSize = size;
			}
			else {
				lParams.LayoutSize = this.PowerPointTaskPanesManager.GetPositionSize(position);
			}
		}
		/// <summary>
		/// Host redraws are frozen while the position changes and are always released in the
		/// finally block, even on an exception. Item.Position is assigned and the pane activated
		/// only when the mapped position differs, so dropping onto the current position changes
		/// nothing.
		/// </summary>
		internal override void SetDragForm(ObroVik.Extensions.ObdelixItemType AItemType, ObroVik.Extensions.OBDELIXWindowLayout ALayout) {
			if (this.PowerPointTaskPanesManager.CheckAllowedDropPosition(this.Item, ALayout)) {
				ObroVik.Extensions.WindowsAPI.APILockWindowUpdate(this.PowerPointTaskPanesManager.HostHandle);
				try {
					OBDELIXPowerPointTaskPanePosition position = this.PowerPointTaskPanesManager.GetPosition(AItemType, ALayout);
					if (this.Item.Position != position) {
						this.Item.Position = position;
						this.Activate();
					}
				}
				finally {
					ObroVik.Extensions.WindowsAPI.APILockWindowUpdate(System.IntPtr.Zero);
				}
			}
		}

		/// <summary>
		/// These overrides answer the base form's questions directly from the collection item, so
		/// each one needs Item to be set.
		/// </summary>
		internal override bool IsDragDropAllowed () {
			return this.Item.IsDragDropAllowed;
		}
		internal override bool UseOfficeThemeBackColor() {
			return this.Item.UseOfficeThemeForBackground;
		}
		internal override bool IsExpandFromMinimizedState() {
			return this.Item.RestoreFromMinimizedState;
		}
        /// <summary>
        /// The shared key comes from a static manager member, while the local key needs a manager
        /// instance, so the local key requires Initialize to have run.
        /// </summary>
        internal override Microsoft.Win32.RegistryKey ObdelixRegistryKey()
		{
			return OBDELIXPowerPointTaskPanesManager.ObdelixRegistryKey();
		}
        internal override Microsoft.Win32.RegistryKey ObdelixLocalRegistryKey()
		{
			return this.PowerPointTaskPanesManager.ObdelixLocalRegistryKey();
		}
		/// <summary>
		/// This is the reverse of the cast in the RegionState getter and relies on the same shared
		/// numeric values.
		/// </summary>
		internal override ObroVik.Extensions.ObdelixInternalRegionState GetDefaultRegionState() {
			return (ObroVik.Extensions.ObdelixInternalRegionState)this.Item.DefaultRegionState;
		}

		/// <summary>
		/// The container pane is built from fContainer, so fContainer has to be created before
		/// fContainerPane.
		/// </summary>
		internal override void CreateObdelixObjectInstances() {
			this.fFormRegion = new ObroVik.Extensions.ObdelixFormRegion(this);
			this.fTheme = new ObroVik.Extensions.ObdelixTheme();
			this.fAppWindow = new ObroVik.Extensions.ObdelixAppWindow(this);
			this.fContainer = new ObroVik.Extensions.ObdelixContainer(this);
			this.fContainerPane = new ObroVik.Extensions.ObdelixContainerPanePP(this.fContainer);
		}
		internal override string ObdelixLayoutKey() {
			return this.obdelixLayoutKey;
		}
		/// <summary>
		/// Draws nothing when BorderSize is 0 or less. v2000 and v2002 use the simple drawing mode
		/// with argument 2, and v2003, v2007 and v2010 use the themed mode with 4; any other
		/// fHostVersion value draws no frame.
		/// </summary>
		internal override void DrawBorder() {
			if (this.BorderSize > 0) {
				switch(this.fHostVersion) {
					case (int)OBDELIXPowerPointVersion.v2000:
					case (int)OBDELIXPowerPointVersion.v2002:
						this.fTheme.DrawFrameAPI(
							this.ObdelixHandle, 
							this.BorderSize, 
							ObroVik.Extensions.DrawMode.drwSimple, 
							2,
							this.BorderSides); 
						break;

					case (int)OBDELIXPowerPointVersion.v2003:
					case (int)OBDELIXPowerPointVersion.v2007:
					case (int)OBDELIXPowerPointVersion.v2010:
        		this.fTheme.DrawFrameAPI(
							this.ObdelixHandle, 
							this.BorderSize, 
							ObroVik.Extensions.DrawMode.drwThemed, 
							4,
							this.BorderSides); 				
						break;
				}
			}
		}
		internal override System.IntPtr PositionInZOrder {
			get {
				return new System.IntPtr(1);
			}
		}
		/// <summary>
		/// True only while at least one handler is subscribed to OBDELIXDragOverMinimized.
		/// </summary>
		internal override bool EnableOverDragMinimizeEvent() {
			return !(this.OBDELIXDragOverMinimizedEvent == null);
		}
		internal override void DoAppWindowProcessWM_PARENTNOTIFY(System.IntPtr hwnd, int uMsg, System.IntPtr wParam, System.IntPtr lParam) {
				// Only a low word of 2 in wParam is handled; lParam, the destroyed child's handle,
				// is compared with this pane's app window handle, and on a match the manager
				// hides the pane for that host.
				if (ObroVik.Extensions.WindowsAPI.LOWORD(wParam.ToInt32()) == 2) {
					ObroVik.Extensions.AppWindowProperty prop = this.fAppWindowProperty;
					if (prop.WindowHandle == lParam) {
						// manager is null after Dispose, so a notification that arrives late is
						// ignored.
						if (this.manager != null) {
							this.manager.DoHideFormWhenWindowIsDestroyed(prop.HostHandle, hwnd);
						}
					}
				}
		}
		/// <summary>
		/// The key comes only from Item.Position; without an Item the previous key, initially
		/// "Unknown", stays in place.
		/// </summary>
		internal void UpdateObdelixLayoutKey(ObroVik.Extensions.ObdelixItemType ItemType) {
			if (this.Item != null) {
				this.obdelixLayoutKey = this.Item.Position.ToString();
			}
		}
		/// <summary>
		/// Runs after the Before-show handlers, so any Splitter or Text changes they make reach the
		/// window properties; Splitter is cast to int.
		/// </summary>
		internal void UpdateAppWindowPropertyAfterBeforeFormShowEvent(ref ObroVik.Extensions.AppWindowProperty appWindowProperty) {
			appWindowProperty.Splitter = (int)this.Item.Splitter;
			appWindowProperty.Caption = this.Text;
		}
		/// <summary>
		/// Returns early when the pane is already hidden, so calling it twice raises the after-hide
		/// event only once.
		/// </summary>
		internal void ObdelixPPHide(bool raiseEvents) {
			try {
                Log.AddMessage("OBDELIXPowerPointTaskPane.ObdelixPPHide");
                Log.AddIndent();
				if (!this.Visible) {
                    Log.AddWarning("form is hidden");
					return;
				}
                if (this.Item != null) {
                    Log.AddMessage(this.Item.Position.ToString());
                }
				// While LockVisible is set (inside ObdelixPPShow's Before-show event), hiding only
				// flips Visible and raises no event, so ObdelixPPShow can read the request.
				if (this.LockVisible) {
					this.Visible = false;
				}
				else {
					// Visible is known to be true at this point, so this captures Injected before
					// base.Hide runs; the after-hide event fires only for a pane that was actually
					// injected and only when raiseEvents is true.
					bool visible = this.Visible && this.Injected;
					base.Hide();
					this.ReleasePowerPointObjects();
					if (raiseEvents && visible) {
						using(OBDELIXAfterTaskPaneHideEventArgs arguments = new OBDELIXAfterTaskPaneHideEventArgs())
							this.OnOBDELIXAfterFormHide(arguments);
					}
				}
                Log.RemoveIndent();
			}
			catch (System.Exception ex) {
				ObroVik.Extensions.ExceptionManager.ProcessError(ex, this, 
					this.GetType().Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name);
			}
		}
		/// <summary>
		/// Returns without showing anything while the manager or the item is missing.
		/// </summary>
		internal void ObdelixPPShow(ObroVik.Extensions.AppWindowProperty appWindowProperty, bool raiseEvents) {
			try {
                Log.AddMessage("OBDELIXPowerPointTaskPane.ObdelixWdShow");
                Log.AddIndent();
				if (this.PowerPointTaskPanesManager == null) {
                    Log.AddWarning("WordTaskPanesManager == null");
					return;
				}
				if (this.Item == null) {
                    Log.AddWarning("Item == null");
					return;
				}
				this.UpdateObdelixLayoutKey((ObroVik.Extensions.ObdelixItemType)appWindowProperty.ItemType);
                
                bool visible = true;
                // The caption is set before the handlers run and again after them, so a Text
                // change made inside a Before-show handler wins.
                appWindowProperty.Caption = this.Text;
    
				// Visible is forced to true with LockVisible set, so a handler's Hide or Show only
				// toggles Visible. For example, a handler calling Hide makes ObdelixPPHide set
				// Visible to false, this method reads false back, and the pane is not shown.
				this.LockVisible = true;
				this.Visible = true;
				if (raiseEvents) {
					using(OBDELIXBeforeTaskPaneShowEventArgs arguments = new OBDELIXBeforeTaskPaneShowEventArgs()) {
						this.OnOBDELIXBeforeFormShow(arguments);
					}
				}
				this.UpdateAppWindowPropertyAfterBeforeFormShowEvent(ref appWindowProperty);
				visible = this.Visible;
				this.LockVisible = false;
        
                // The window properties are applied before ShowInternal, and After-show is raised
                // only once the pane has been shown.
                if (visible) {
                    this.InitProprties(appWindowProperty);
                    this.ShowInternal();
                    if (raiseEvents) {
                        using(OBDELIXAfterTaskPaneShowEventArgs arguments = new OBDELIXAfterTaskPaneShowEventArgs()) {
                            this.OnOBDELIXAfterFormShow(arguments);
                        }
                    }
            }
        		else {
            	// A show cancelled by a handler releases the host objects, the same as a hide.
            	this.ReleasePowerPointObjects();
        		}
        		Log.RemoveIndent();
			}
			catch (System.Exception ex) {
				ObroVik.Extensions.ExceptionManager.ProcessError(ex, this, 
					this.GetType().Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name);
			}
		}
		/// <summary>
		/// Lets the manager set or clear the developer-hidden flag without changing visibility.
		/// </summary>
		internal void MarkHiddenByDeveloper(bool value) {
			this.isHiddenByDeveloper = value;
		}
		/// <summary>
		/// Same value as CurrentPowerPointWindowHandle, exposed internally for the manager.
		/// </summary>
		internal System.IntPtr HostHandle {
			get {
				return this.hostHandle;
			}
		}
		internal bool IsHiddenByDeveloper {
			get {
				return this.isHiddenByDeveloper;
			}
		}
		protected override void WndProc(ref System.Windows.Forms.Message m) {			
			base.WndProc(ref m);
		    if (m.Msg == (int)(ObroVik.Extensions.SubclassMessages.msgObdelixCommand)) {
			}
		}
		protected override void OnLoad(System.EventArgs e) {
			try	{
				if (!this.wasLoad) {
					try	{
						base.OnLoad(e);
					}
					finally {
						this.wasLoad = true;
					}
				}
			}
			catch (System.Exception ex) {
				ObroVik.Extensions.ExceptionManager.ProcessError(ex, this, 
					this.GetType().Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name);
			}
		}
	}
	#endregion

	#region OBDELIXBeforeTaskPaneShowEventArgs
	/// <summary>
	/// Carries no data; like the other argument classes below, it implements IDisposable with an
	/// empty Dispose so the raisers can create it in a using block.
	/// </summary>
	public class OBDELIXBeforeTaskPaneShowEventArgs : System.EventArgs, System.IDisposable {
		internal OBDELIXBeforeTaskPaneShowEventArgs() { }
		#region System.IDisposable Members
		void System.IDisposable.Dispose() {
		}
		#endregion
	}
	#endregion
	#region OBDELIXAfterTaskPaneShowEventArgs
	/// <summary>
	/// Passed to OBDELIXAfterTaskPaneShow handlers only after ShowInternal has run.
	/// </summary>
	public class OBDELIXAfterTaskPaneShowEventArgs : System.EventArgs, System.IDisposable {
		internal OBDELIXAfterTaskPaneShowEventArgs() { }
		#region System.IDisposable Members
		void System.IDisposable.Dispose() {
		}
		#endregion
	}
	#endregion
	#region OBDELIXAfterTaskPaneHideEventArgs
	/// <summary>
	/// Created only when ObdelixPPHide was asked to raise events and the pane had been injected.
	/// </summary>
	public class OBDELIXAfterTaskPaneHideEventArgs : System.EventArgs, System.IDisposable {
		internal OBDELIXAfterTaskPaneHideEventArgs() { }
		#region System.IDisposable Members
		void System.IDisposable.Dispose() {
		}
		#endregion
	}
	#endregion
	#region OBDELIXEnterEventArgs
	/// <summary>
	/// Created fresh by OnOBDELIXEnter for each raise.
	/// </summary>
	public class OBDELIXEnterEventArgs: System.IDisposable {
		internal OBDELIXEnterEventArgs() { }
		#region System.IDisposable Members
		void System.IDisposable.Dispose() {
		}
		#endregion
	}
	#endregion
	#region OBDELIXLeaveEventArgs
	/// <summary>
	/// Created fresh by OnOBDELIXLeave for each raise.
	/// </summary>
	public class OBDELIXLeaveEventArgs: System.IDisposable {
		internal OBDELIXLeaveEventArgs() { }
		#region System.IDisposable Members
		void System.IDisposable.Dispose() {
		}
		#endregion
	}
	#endregion
	#region OBDELIXPostMessageReceivedEventArgs
	/// <summary>
	/// Holds the wParam and lParam given to OnOBDELIXPostMessageReceived and exposes them
	/// read-only.
	/// </summary>
	public class OBDELIXPostMessageReceivedEventArgs : System.IDisposable {
		private System.IntPtr _wParam = System.IntPtr.Zero;
		private System.IntPtr _lParam = System.IntPtr.Zero;
		#region constructor
		internal OBDELIXPostMessageReceivedEventArgs(System.IntPtr wParam, System.IntPtr lParam) {
			this._wParam = wParam;
			this._lParam = lParam;
		}
		#endregion
		#region System.IDisposable Members
		void System.IDisposable.Dispose() {
		}
		#endregion
		#region properties
		public System.IntPtr WParam {
			get { return this._wParam; }
		}
		public System.IntPtr LParam {
			get { return this._lParam; }
		}
		#endregion
	}
	#endregion
	#region OBDELIXCloseButtonClickEventArgs
	/// <summary>
	/// CloseForm starts as true and DisableItem as false, so a click that no handler changes keeps
	/// those defaults.
	/// </summary>
	public class OBDELIXCloseButtonClickEventArgs: System.IDisposable {
		private bool _closeForm = true;
		private bool _disableItem = false;
		internal OBDELIXCloseButtonClickEventArgs() {
		}
		#region Properties
		public bool CloseForm {
			get {
				return this._closeForm;
			}
			set {
				if (value != this._closeForm)
					this._closeForm = value;
			}
		}
		public bool DisableItem {
			get {
				return this._disableItem;
			}
			set {
				if (value != this._disableItem)
					this._disableItem = value;
			}
		}
		#endregion
		#region System.IDisposable Members
		void System.IDisposable.Dispose() {
		}
		#endregion

	}
	#endregion
}
