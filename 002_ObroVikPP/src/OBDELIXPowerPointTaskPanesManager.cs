/*
 * Hosts a collection of task pane items inside the PowerPoint window and drives their whole
 * lifecycle. Construction creates the items collection, a process-wide exception manager and a
 * window-behaviour singleton, then records the instance as the static Singleton. SetOwner wraps
 * the add-in module, checks its type and connects to its COM events. DoAddinInitialize then wraps
 * the host application, loads saved positions, raises OBDELIXInitialize, and creates the receiver
 * window, application event sink and hook before showing forms for the active window. Later
 * activations go through DoProcessContextWindow to ShowForm for each item, and Dispose tears
 * everything down through FullFinalizeClass.
 */
namespace ObroVik.PP {
	using System;
	using System.Reflection;
	using System.Runtime.InteropServices;
	using System.ComponentModel;
	using System.ComponentModel.Design;
	using System.ComponentModel.Design.Serialization;
	using System.Runtime.CompilerServices;
	using System.Drawing;
	using Microsoft.Win32;
	using ObroVik.Extensions;
	
	/// <summary>
	/// Represents the OBDELIXPowerPointTaskPanesManager component that allows you to register ObroVik items
	/// </summary>
	[Guid("ADE6F0D5-1005-406d-B1BF-F9879F000001")]
	[DesignerAttribute("ObroVik.PP.Design.OBDELIXPowerPointTaskPanesManagerDesigner, ObroVik.PP.2005.Design")]
	[DesignTimeVisible(true)]
	[ComVisible(true)]
	[ToolboxBitmap(typeof(OBDELIXPowerPointTaskPanesManager), "OBDELIXPowerPointTaskPanesManager.ico")]
	[ToolboxItem(false)]
	[DefaultProperty("Items")]
	[DesignerSerializer("ObroVik.PP.Design.OBDELIXPowerPointTaskPanesManagerCodeDomSerializer, ObroVik.PP.2005.Design", "System.ComponentModel.Design.Serialization.CodeDomSerializer, System.Design")]
	public sealed class OBDELIXPowerPointTaskPanesManager : System.ComponentModel.Component {
		/// <summary>
		/// The stored assembly is read back through CallingAssembly; SetOwner sets it only after
		/// the module type check passes, and ReleaseOwner clears it.
		/// </summary>
		private void SetCallingAssembly(System.Reflection.Assembly assembly) {
			Log.AddMessage("SetCallingAssembly");
			this.callingAssembly = assembly;
		}
		private void ReleaseCallingAssembly() {
			Log.AddMessage("ReleaseCallingAssembly");
			this.callingAssembly = null;
		}

		/// <summary>
		/// Runs from the constructor, so Items is never null when the designer or code starts
		/// adding items. The collection receives this manager as its owner.
		/// </summary>
		private void CreateItems() {
			Log.AddMessage("CreateItems");
			this.items = new OBDELIXPowerPointTaskPanesCollection(this);
		}
		/// <summary>
		/// Nulling the field makes a second FullFinalizeClass pass skip the collection instead of
		/// disposing it twice.
		/// </summary>
		private void DisposeItems() {
			if (this.items != null) {
				Log.AddMessage("DisposeItems");
				this.items.Dispose();
				this.items = null;
			}
		}
		/// <summary>
		/// ExceptionManager.Instance is static and shared by the process. The first manager created
		/// outside design mode installs it, and later managers only log a warning and keep the
		/// existing one.
		/// </summary>
		private void CreateExceptionManager() {
			if (!this.DesignMode) {
				Log.AddMessage("CreateExceptionManager");
				if (ExceptionManager.Instance == null) {
					ExceptionManager.Instance = new ADXXPPExceptionManager(this);
				}
				else {
					Log.AddWarning("ExceptionManager.Instance != null");
				}
			}
		}
		/// <summary>
		/// Disposes whichever instance ExceptionManager.Instance holds at that moment, no matter
		/// which manager created it.
		/// </summary>
		private void DisposeExceptionManager() {
			if (ExceptionManager.Instance != null) {
				Log.AddMessage("DisposeExceptionManager");
				ExceptionManager.Instance.Dispose();
				ExceptionManager.Instance = null;
			}
		}
		/// <summary>
		/// Uses the same first-wins pattern as the exception manager, but runs in design mode too.
		/// </summary>
		private void CreateObdelixAppWindowBehaviour() {
			if (ObdelixAppWindowBehaviour.Singleton == null) {
				ObdelixAppWindowBehaviour.Singleton = new ObdelixPowerPointAppWindowBehaviour();
			}
			else {
				Log.AddWarning("ObdelixAppWindowBehaviour.Singleton != null");
			}
		}
		private void DisposeObdelixAppWindowBehaviour() {
			ObdelixAppWindowBehaviour.DisposeSingleton();
		}
		/// <summary>
		/// Only the five listed versions connect. PowerPointVersion returns vUnknown while no
		/// application wrapper exists, which lands in default and throws; DoAddinInitialize catches
		/// that and skips the hook and the first activation.
		/// </summary>
		private void CreatePowerPointEvents() {
			switch (this.PowerPointVersion) {
				case OBDELIXPowerPointVersion.v2000:
				case OBDELIXPowerPointVersion.v2002:
				case OBDELIXPowerPointVersion.v2003:
				case OBDELIXPowerPointVersion.v2007:
				case OBDELIXPowerPointVersion.v2010:
					Log.AddMessage("CreatePowerPointEvents");
					this.powerPointApplicationEventsImpl = new PowerPointApplicationEvents(this);
					// Connects the event sink to the application COM object for the interface that
					// the GUID identifies. The sink must exist before the connector that advises
					// it.
					this.powerPointApplicationConnector = new ConnectionPointConnector(this.powerPointApplicationEventsImpl, this.PowerPointApplication.Object, new Guid("914934C2-5A91-11CF-8700-00AA0060263B"));
					break;
				default:
					throw new Exception("Unknown PowerPoint Version.");
			}
		}
		/// <summary>
		/// The connector is disposed before the sink, so no callback can reach a sink that is
		/// already disposed.
		/// </summary>
		private void DisposePowerPointEvents() {
			Log.AddMessage("DisposePowerPointEvents");
			if (this.powerPointApplicationConnector != null) {
				Log.AddMessage("powerPointApplicationConnector.Dispose();");
				this.powerPointApplicationConnector.Dispose();
				this.powerPointApplicationConnector = null;
			}
			if (this.powerPointApplicationEventsImpl != null) {
				Log.AddMessage("powerPointApplicationEvents.Dispose();");
				this.powerPointApplicationEventsImpl.Dispose();
				this.powerPointApplicationEventsImpl = null;
			}
		}
		/// <summary>
		/// Once this field is non-null, AddinModuleWrapperInitialized becomes true, and any later
		/// SetOwner call throws.
		/// </summary>
		private void CreateAddinModuleWrapper(object AddinModule) {
			Log.AddMessage("CreateAddinModuleWrapper");
			this.addinModuleWrapper = new AddinModuleWrapper(AddinModule);
		}
		private void DisposeAddinModuleWrapper() {
			Log.AddMessage("DisposeAddinModuleWrapper");
			if (this.addinModuleWrapper != null) {
				this.addinModuleWrapper.Dispose();
				this.addinModuleWrapper = null;
			}
		}
		/// <summary>
		/// The hook takes the host version as an int. DoAddinInitialize creates it only after the
		/// application events are connected.
		/// </summary>
		private void CreateHook() {
			Log.AddMessage("CreateHook");
			this.powerPointHook = new ADXPPHook((int)this.PowerPointVersion);
		}
		private void DisposeHook() {
			if (this.powerPointHook != null) {
				Log.AddMessage("DisposeHook");
				this.powerPointHook.Dispose();
				this.powerPointHook = null;
			}
		}
		/// <summary>
		/// Requires a successful SetOwner; with no wrapper, reading HostType throws, and the catch
		/// in DoAddinInitialize handles it. For any other host type the field stays null, and
		/// DoAddinInitialize stops early.
		/// </summary>
		private void CreatePowerPointApplicationWrapper() {
			if (this.AddinModuleWrapper.HostType == (int)OBDELIXOfficeHostApp.ohaPowerPoint) {
				Log.AddMessage("CreatePowerPointApplicationWrapper");
				this._powerPointApplication = new PowerPointApplicationWrapper(this.AddinModuleWrapper.HostApplication);
			}
		}
		private void DisposePowerPointApplicationWrapper() {
			Log.AddMessage("DisposePowerPointApplicationWrapper");
			if (this._powerPointApplication != null) {
				Log.AddMessage("DisposePowerPointApplicationWrapper");
				this._powerPointApplication.Dispose();
				this._powerPointApplication = null;
			}
		}
		/// <summary>
		/// The custom message reads ReceiverWindowHandle only after receiverWindow is assigned, so
		/// it gets the real handle rather than IntPtr.Zero. ShowForm later copies the same handle
		/// into each AppWindowProperty.
		/// </summary>
		private void CreateReceiverWindow() {
			Log.AddMessage("CreateReceiverWindow");
			this.receiverWindow = new ADXXReceiverWindow("OBDELIXPpReceiverWindowCaption");
			RegionCloseButtonClickMessage msg = new RegionCloseButtonClickMessage(this.ReceiverWindowHandle, this);
			this.receiverWindow.AddReceiverCustomMessage(msg);
		}
		private void DisposeReceiverWindow() {
			if (this.receiverWindow != null) {
				Log.AddMessage("DisposeReceiverWindow");
				this.receiverWindow.Dispose();
				this.receiverWindow = null;
			}
		}
		/// <summary>
		/// Same pattern as the application events: build the sink first, then connect it to the
		/// add-in module COM object for the GUID-identified interface.
		/// </summary>
		private void CreateAddinModuleEvents() {
			Log.AddMessage("CreateAddinModuleEvents");
			this.addinModuleEvents = new AddinEvents(this);
			this.addinModuleConnector = new ConnectionPointConnector(this.addinModuleEvents, this.AddinModuleWrapper.AddinModuleObj, new Guid("441D6D15-71C6-43f7-89AF-B56EA1516DAE"));
		}
		/// <summary>
		/// Disconnects before disposing the sink, as DisposePowerPointEvents does.
		/// </summary>
		private void DisposeAddinModuleEvents() {
			Log.AddMessage("DisposeAddinModuleEvents");
			if (this.addinModuleConnector != null) {
				Log.AddMessage("DisposeAddinModuleConnector");
				this.addinModuleConnector.Dispose();
				this.addinModuleConnector = null;
			}
			if (this.addinModuleEvents != null) {
				Log.AddMessage("DisposeAddinModuleEvents");
				this.addinModuleEvents.Dispose();
				this.addinModuleEvents = null;
			}
		}
		/// <summary>
		/// The LogIndent scope nests the log lines of the three release steps under one heading.
		/// </summary>
		private void ReleaseOwner() {
			using (new LogIndent("ReleaseOwner")) {
				ReleaseCallingAssembly();
				this.DisposeAddinModuleWrapper();
				this.DisposeAddinModuleEvents();
			}
		}

		/// <summary>
		/// Singleton is assigned last. A second manager overwrites it, while the first manager's
		/// exception manager stays installed.
		/// </summary>
		private void InitializeClass() {
			CreateItems();
			CreateExceptionManager();
			CreateObdelixAppWindowBehaviour();
			singleton = this;
		}

		/// <summary>
		/// Runs roughly in reverse order of creation: forms first, then the receiver window, hook,
		/// owner, events and application wrapper. The runtime-only parts are skipped in design mode
		/// because they were never created there. A single try covers every step, so an exception
		/// in one step skips the remaining ones, including the reset of singleton.
		/// </summary>
		private void FullFinalizeClass() {
			Log.AddMessage("FullFinalizeClass");
			try {
				this.DisposeItems();
				if (!this.DesignMode) {
					this.DisposeReceiverWindow();
					this.DisposeHook();
					this.ReleaseOwner();
					this.DisposePowerPointEvents();
					this.DisposePowerPointApplicationWrapper();
				}
				this.DisposeExceptionManager();
				this.DisposeObdelixAppWindowBehaviour();
				singleton = null;
			}
			catch(Exception exc) {
				ExceptionManager.ProcessError(exc, this, GetType().Name + "." + MethodBase.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// This member supports the ObroVik infrastructure and is not intended to be used directly from your code.
		/// </summary>
		[Description("This member supports the ObroVik infrastructure and is not intended to be used directly from your code.")]
		public void SetOwner(object AddinModule) {
			// In design mode this does nothing. A null module raises ArgumentException and a
			// second call raises a plain Exception; both are caught and sent to ProcessError, so
			// the caller sees no exception.
			try {
				if (!this.DesignMode) {
					Log.AddSystemInfo("Start Time: " + DateTime.Now.ToString());
					Log.AddSystemInfo(Globals.ProductVersionAndPackage());
					Log.AddMessage("SetOwner");
					if (AddinModule == null) {
						throw new ArgumentException("Can not initialize owner to null");
					}
					if (this.AddinModuleWrapperInitialized) {
						throw new Exception("Effort set initialized owner");
					}
					this.CreateAddinModuleWrapper(AddinModule);
					// If the compatibility check fails, the wrapper is disposed and nulled again.
					// The owner stays unset, no events are connected, and a later SetOwner call
					// may try again.
					if (!this.AddinModuleWrapper.CheckAddinModuleTypeCompatibility(new string[] {
						"OBDELIXAddinModule",
						"OBDELIXPowerPointModule",
						"OBDELIXPowerPointAddin",
						"OBDELIXAddin" })) 
					{
						this.DisposeAddinModuleWrapper();
						return;
					}
					// Assembly.GetCallingAssembly returns the assembly of the method that called
					// SetOwner.
					this.SetCallingAssembly(Assembly.GetCallingAssembly());

					this.CreateAddinModuleEvents();
				}
			}
			catch(Exception exc) {
				ExceptionManager.ProcessError(exc, this, GetType().Name + "." + MethodBase.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// Returns the add-in module the component is located on.
		/// </summary>
		[Browsable(false)]
		[Description("Returns the add-in module the component is located on.")]
		public object AddinModule {
			// Null before a successful SetOwner and after ReleaseOwner.
			get {
				if (this.AddinModuleWrapper != null) {
					return this.AddinModuleWrapper.AddinModuleObj;
				}
				else {
					return null;
				}
			}
		}
		/// <summary>
		/// Returns a reference to PowerPoint.Application (a COM object).
		/// </summary>
		[Browsable(false)]
		[Description("Returns a reference to PowerPoint.Application (a COM object).")]
		public object PowerPointAppObj {
			// Null until DoAddinInitialize has created the application wrapper, which happens only
			// for a PowerPoint host.
			get {
				if (this.PowerPointApplication != null) {
					return this.PowerPointApplication.Object;
				}
				else {
					return null;
				}
			}
		}
				/// <summary>
		/// A collection of items that manage form embedding. Every item (of the <see cref="OBDELIXPowerPointTaskPanesCollectionItem"/> type) specifies the form to be embedded as well as the position and other aspects of form embedding.
		/// </summary>
		[Description("A collection of items that manage form embedding. Every item (of the OBDELIXPowerPointTaskPanesCollectionItem type) specifies the form to be embedded as well as the position and other aspects of form embedding.")]
		[SupportedInVisualDesigner()]
		[DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)]
		public OBDELIXPowerPointTaskPanesCollection Items {
			// The setter swaps the reference only. DisposeItems later disposes whatever collection
			// is held at that time.
			get { return this.items; }
			set { items = value; }
		}
		/// <summary>
		/// Occurs before the Word Forms Manager is initialized.
		/// </summary>
		[Description("Occurs before the Word Forms Manager is initialized.")]
		[Category("ObroVik")]
		public event OBDELIXInitializeEventHandler OBDELIXInitialize {
			// With MethodImplOptions.Synchronized on an instance accessor, add and remove lock on
			// this instance, so concurrent subscriptions cannot lose a delegate.
			[MethodImpl(MethodImplOptions.Synchronized)]
			add{ initializeHandler += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove{ initializeHandler -= value; }
		}
		/// <summary>
		/// Occurs before a form instance (of the OBDELIXPowerPointTaskPane Type) is created. Allows preventing the creation of the instance. 
		/// </summary>
		[Description("Occurs before a form instance (of the OBDELIXPowerPointTaskPane Type) is created. Allows preventing the creation of the instance. ")]
		[Category("ObroVik")]
		public event OBDELIXBeforeTaskPaneInstanceCreateEventHandler OBDELIXBeforeTaskPaneInstanceCreate { 
			[MethodImpl(MethodImplOptions.Synchronized)]
			add{ beforeTaskPaneInstanceCreateHandler += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove{ beforeTaskPaneInstanceCreateHandler -= value; }
		}
		/// <summary>
		/// Occurs when the OBDELIXPowerPointTaskPanesManager generates an exception.
		/// </summary>
		[Description("Occurs when the OBDELIXPowerPointTaskPanesManager generates an exception.")]
		[Category("ObroVik")]
		public event OBDELIXErrorEventHandler OBDELIXError {
			[MethodImpl(MethodImplOptions.Synchronized)] add { errorHandler += value; }
			[MethodImpl(MethodImplOptions.Synchronized)] remove { errorHandler -= value; }
		}

		// Inner functions that implement event-firing capabilities			

		private void OnOBDELIXBeforeFormInstanceCreate(OBDELIXBeforeTaskPaneInstanceCreateEventArgs e) {
			// The handler is copied to a local first, so an unsubscribe between the null check and
			// the call cannot null it. The call runs inside an OBDELIXEventRaising scope with
			// LockRegionState. A handler exception goes to ProcessError, and
			// CreateTaskPaneInstance still reads Cancel afterwards.
			OBDELIXBeforeTaskPaneInstanceCreateEventHandler eh = beforeTaskPaneInstanceCreateHandler;
			if (null != eh) {
				try {
					using (new OBDELIXEventRaising("OBDELIXBeforeTaskPaneInstanceCreate", EventOptions.LockRegionState))
					eh(this, e);
				}
				catch(Exception exc) {
					ExceptionManager.ProcessError(exc, this, MethodBase.GetCurrentMethod().ReflectedType.Name + "." + MethodBase.GetCurrentMethod().Name);			}
			}
		}

		/// <summary>
		/// The event args are created fresh for each raise and disposed after the handlers return,
		/// before any catch runs.
		/// </summary>
		private void OnOBDELIXInitialize() {
			OBDELIXInitializeEventHandler eh = initializeHandler;
			if (null != eh) {
				try {
					using (OBDELIXInitializeEventArgs ne = new OBDELIXInitializeEventArgs())
					using (new OBDELIXEventRaising("OBDELIXInitialize", EventOptions.LockRegionState))
					eh(this, ne);
				}
				catch(Exception exc) {
					ExceptionManager.ProcessError(exc, this, MethodBase.GetCurrentMethod().ReflectedType.Name + "." + MethodBase.GetCurrentMethod().Name);
				}
			}
		}

		private void OnOBDELIXError(OBDELIXErrorEventArgs e) {
			OBDELIXErrorEventHandler eh = errorHandler;
			if (null != eh) {
				try {
					// A failure inside an error handler gets the default error handling, not
					// ProcessError, which would raise this event again.
					using (new OBDELIXEventRaising("OBDELIXError", EventOptions.LockRegionState)) { eh(this, e); }
				}
					catch(Exception exc) {
						OBDELIXExceptionManager.DoError(exc, this, MethodBase.GetCurrentMethod().ReflectedType.Name + "." + MethodBase.GetCurrentMethod().Name);
					}
			}
		}

		/// <summary>
		/// Gives other types in the assembly access to the protected Component.DesignMode.
		/// </summary>
		internal bool DesignModeInternal {
			get { return DesignMode; }
		}
		/// <summary>
		/// Set by InitializeClass and cleared by FullFinalizeClass, so it points at the most
		/// recently constructed manager that has not finished disposing.
		/// </summary>
		internal static OBDELIXPowerPointTaskPanesManager Singleton {
			get { return singleton; }
		}

		/// <summary>
		/// Converts a single pane position to the matching drop-position flag. Any value outside
		/// the four directions yields Unknown.
		/// </summary>
		internal static OBDELIXPowerPointAllowedDropPositions ConvertPositionToAllowedDropPosition(OBDELIXPowerPointTaskPanePosition Position) {
			switch(Position) {
				case OBDELIXPowerPointTaskPanePosition.Bottom:
					return OBDELIXPowerPointAllowedDropPositions.Bottom;
				case OBDELIXPowerPointTaskPanePosition.Left:
					return OBDELIXPowerPointAllowedDropPositions.Left;
				case OBDELIXPowerPointTaskPanePosition.Right:
					return OBDELIXPowerPointAllowedDropPositions.Right;
				case OBDELIXPowerPointTaskPanePosition.Top:
					return OBDELIXPowerPointAllowedDropPositions.Top;
				case OBDELIXPowerPointTaskPanePosition.Unknown:
					return OBDELIXPowerPointAllowedDropPositions.Unknown;
				default:
					return OBDELIXPowerPointAllowedDropPositions.Unknown;
			}
		}
		/// <summary>
		/// Only items that allow drag and drop load a saved position. DoAddinInitialize calls this
		/// before OnOBDELIXInitialize, so initialize handlers already see the loaded positions.
		/// </summary>
		internal void LoadPositionsFromRegistry() {
			// PowerPoint Items
			foreach (OBDELIXPowerPointTaskPanesCollectionItem Item in this.Items) {
				if (Item.IsDragDropAllowed) {
					Item.LoadPositionFromRegistry();
				}
			}
		}

		/// <summary>
		/// Tries the four directions in a fixed order and returns on the first match. Each
		/// direction maps to a distinct layout, so the result is true exactly when the item allows
		/// the direction matching WindowLayout. Example: with Left|Right allowed and layout Right,
		/// Bottom fails the flag test, Left passes the flag test but maps to Left, and Right
		/// matches, so the result is true.
		/// </summary>
		internal bool CheckAllowedDropPosition(OBDELIXPowerPointTaskPanesCollectionItem Item, OBDELIXWindowLayout WindowLayout) {
			if (this.CompareAllowedDropPositionsAndWindowLayout(Item, WindowLayout, OBDELIXPowerPointAllowedDropPositions.Bottom))
				return true;
			else if (this.CompareAllowedDropPositionsAndWindowLayout(Item, WindowLayout, OBDELIXPowerPointAllowedDropPositions.Left))
				return true;
			else if (this.CompareAllowedDropPositionsAndWindowLayout(Item, WindowLayout, OBDELIXPowerPointAllowedDropPositions.Right))
				return true;
			else if (this.CompareAllowedDropPositionsAndWindowLayout(Item, WindowLayout, OBDELIXPowerPointAllowedDropPositions.Top))
				return true;
			else
				return false;
		}

		internal bool CompareAllowedDropPositionsAndWindowLayout(OBDELIXPowerPointTaskPanesCollectionItem Item, OBDELIXWindowLayout WindowLayout, OBDELIXPowerPointAllowedDropPositions AllowedDropPosition) {
			// All bits of AllowedDropPosition must be set in the item's flags. Layout mapping
			// happens only after that test, and every caller here passes a single direction, so
			// the throwing default of GetOBDELIXWindowLayout is never reached from
			// CheckAllowedDropPosition.
			if ((Item.AllowedDropPositions & AllowedDropPosition) == AllowedDropPosition) {
				OBDELIXWindowLayout layout = this.GetOBDELIXWindowLayout(AllowedDropPosition);
				if (layout == WindowLayout) {
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Accepts only the four single directions; Unknown or a combined flag value throws.
		/// </summary>
		internal OBDELIXWindowLayout GetOBDELIXWindowLayout(OBDELIXPowerPointAllowedDropPositions AllowedDropPosition) {
			switch(AllowedDropPosition) { 
				case OBDELIXPowerPointAllowedDropPositions.Top:
					return OBDELIXWindowLayout.Top;
				case OBDELIXPowerPointAllowedDropPositions.Bottom:
					return OBDELIXWindowLayout.Bottom;
				case OBDELIXPowerPointAllowedDropPositions.Right:
					return OBDELIXWindowLayout.Right;
				case OBDELIXPowerPointAllowedDropPositions.Left:
					return OBDELIXWindowLayout.Left;
				default :
					throw new Exception("GetObdelixLayout: The OBDELIXWindowLayout is not found.");

			}
		}

		/// <summary>
		/// Only PPMain has a mapping. GetObdelixItemType returns PPDocument, so calling this with
		/// that result throws.
		/// </summary>
		internal OBDELIXPowerPointTaskPanePosition GetPosition(ObdelixItemType ItemType, OBDELIXWindowLayout WindowLayout) {
			switch (ItemType) {
				case ObdelixItemType.PPMain:
					switch (WindowLayout) {
						case OBDELIXWindowLayout.Bottom:
							return OBDELIXPowerPointTaskPanePosition.Bottom;
						case OBDELIXWindowLayout.Left:
							return OBDELIXPowerPointTaskPanePosition.Left;
						case OBDELIXWindowLayout.Right:
							return OBDELIXPowerPointTaskPanePosition.Right;
						case OBDELIXWindowLayout.Top:
							return OBDELIXPowerPointTaskPanePosition.Top;
						// Unlike GetObdelixLayout, a layout outside the four directions yields
						// Unknown here instead of throwing.
						default:
							return OBDELIXPowerPointTaskPanePosition.Unknown;
					}
			}
			throw new Exception("GetPosition: The OBDELIXPowerPointTaskPanePosition is not found.");
		}

		/// <summary>
		/// The value name is the position key followed by OBDELIXForm.SizeKeyValue. Passing r as
		/// the default makes a missing value return a boxed 0, and the unboxing cast expects a
		/// DWORD value. Because ObdelixRegistryKey creates the key when it is missing, even a read
		/// can leave an empty key behind.
		/// </summary>
		internal int GetPositionSize(OBDELIXPowerPointTaskPanePosition Position) {
			int r = 0;
			RegistryKey rk = null;
			Object o = null;
			try {
				string strPos = OBDELIXPowerPointTaskPane.GetPositionKey(Position);
				rk = ObdelixRegistryKey();
				if (rk != null) {
					o  = rk.GetValue(strPos + OBDELIXForm.SizeKeyValue, r);
					if (o != null) {
						return (int) o;
					}
				}
			}
			finally {
				// The finally block closes the key on both the early return and the fall-through
				// path.
				if (rk != null) {
					rk.Close();
				}
			}
			return r;
		}

		/// <summary>
		/// CreateSubKey creates every missing level under HKCU, so this never returns null
		/// unless the registry call throws. Callers own the returned key and must close it.
		/// </summary>
		internal static RegistryKey ObdelixRegistryKey() {
			return Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"Software\Microsoft\Office\PowerPoint\AddIns\" + Globals.ADXPPForm);
		}

		/// <summary>
		/// Returns a subkey under the add-in module's own registry key, creating it if needed.
		/// Returns null when there is no owner or the module has no key; the caller closes a
		/// non-null result.
		/// </summary>
		internal RegistryKey ObdelixLocalRegistryKey() {
			if (this.AddinModule != null) {
				RegistryKey rkAddinModuleKey = AddinModuleWrapper.GetRegistryKey(AddinModule);
				if (rkAddinModuleKey != null) {
					return rkAddinModuleKey.CreateSubKey(Globals.ADXPPForm);
				}
			}
			return null;
		}

		/// <summary>
		/// Acts only on hidden forms. It builds a context from the current application state and
		/// runs every ShowForm check, so a disabled item or one with an unknown position still
		/// stays hidden.
		/// </summary>
		internal void TryShow(OBDELIXPowerPointTaskPane form) {
			if (!form.Visible) {
				using (PowerPointContextArgs contextArgs = new PowerPointContextArgs(this)) {
					this.ShowForm(form.Item, contextArgs);
				}
			}
		}

		/// <summary>
		/// Returns null only when a before-create handler sets Cancel. When CreateTaskPane yields
		/// null, this throws instead, and the ShowForm catch handles it. The warning logs
		/// AssemblyTaskPaneClassName, while the exception text uses TaskPaneClassName.
		/// </summary>
		internal OBDELIXPowerPointTaskPane CreateTaskPaneInstance(OBDELIXPowerPointTaskPanesCollectionItem Item, IntPtr HostHandle) {
			OBDELIXPowerPointTaskPane ret = null;
			using (OBDELIXBeforeTaskPaneInstanceCreateEventArgs cancelArgs = new OBDELIXBeforeTaskPaneInstanceCreateEventArgs(Item)) {
				this.OnOBDELIXBeforeFormInstanceCreate(cancelArgs);
				if (!cancelArgs.Cancel) {	
					ret = Item.CreateTaskPane();
					if (ret != null) {
						ret.SetHostHandle(HostHandle);
					}
					if (ret == null) {
						Log.AddWarning(String.Format("A {0} task pane has not been created.", Item.AssemblyTaskPaneClassName));
						throw new Exception(String.Format("A {0} task pane has not been created.", Item.TaskPaneClassName));
					}
				}
			}
			return ret;
		}

		internal void ShowForm(OBDELIXPowerPointTaskPanesCollectionItem Item, PowerPointContextArgs ContextArgs) {
			Log.AddMessage("DoShowForm");
			// All three must hold. For example, Position Right, a non-empty class name and Enabled
			// true continue, while an empty class name stops here.
			bool showForm = (Item.Position != OBDELIXPowerPointTaskPanePosition.Unknown) 
				&& (Item.TaskPaneClassName.Length > 0)
				&& (Item.Enabled);

			if (!showForm) {
				Log.AddMessage("!PropertiesIsSetToShowUpForm");
				return;
			}
			try {
				AppWindowProperty property = new AppWindowProperty();
				// The item fills the property from the context; the receiver handle is then always
				// taken from this manager's window.
				Item.SetAppWindowProperty(ContextArgs, ref property);
				property.ReceiverHandle = this.ReceiverWindowHandle;

				// A zero window handle means there is no target window, so no form is looked up or
				// created.
				bool bCreateForm = ((int)property.WindowHandle > 0);
				if (bCreateForm) {
					// An existing form for the same host handle is reused, and a new one is
					// created only when none exists. The form is shown only if it is not visible,
					// was not hidden through the close button, and is not injected, and it gets
					// its context before ObdelixPPShow.
					OBDELIXPowerPointTaskPane form = Item.FindForm(ContextArgs.HostHandle);
					if (form == null) {
						form = this.CreateTaskPaneInstance(Item, ContextArgs.HostHandle);
					}
					if ((form != null) && (!form.Visible) && (!form.IsHiddenByDeveloper) && (!form.Injected)) {
						form.SetContext(ContextArgs, property);
						form.ObdelixPPShow(property, true);
					}
				}
			}
			catch(Exception exc) {
				ExceptionManager.ProcessError(exc, this, GetType().Name + "." + MethodBase.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// Items are shown in collection order. ShowForm catches its own exceptions, so one failing
		/// item does not stop the rest.
		/// </summary>
		internal void ShowForms(PowerPointContextArgs Context) {
			foreach (OBDELIXPowerPointTaskPanesCollectionItem Item in this.Items) {
				this.ShowForm(Item, Context);
			}
		}

		/// <summary>
		/// A linear search over every instance of every item; null when no form has the handle.
		/// </summary>
		internal OBDELIXPowerPointTaskPane FindFormByHandle(IntPtr formHandle) {
			for (int i = 0; i < this.Items.Count; i++) {
				foreach (OBDELIXPowerPointTaskPane form in this.Items[i].TaskPaneInstances) {
					if (form.Handle == formHandle) {
						return form;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Returns PPDocument for every item, whatever the argument.
		/// </summary>
		internal ObdelixItemType GetObdelixItemType(OBDELIXPowerPointTaskPanesCollectionItem Item) {
			return ObdelixItemType.PPDocument;
		}

		/// <summary>
		/// Depends only on Item.Position; Unknown or any other value throws.
		/// </summary>
		internal OBDELIXWindowLayout GetObdelixLayout(OBDELIXPowerPointTaskPanesCollectionItem Item, ObdelixItemType ItemType) {
			switch (Item.Position) {
				case OBDELIXPowerPointTaskPanePosition.Top:
					return OBDELIXWindowLayout.Top;
				case OBDELIXPowerPointTaskPanePosition.Bottom:
					return OBDELIXWindowLayout.Bottom;
				case OBDELIXPowerPointTaskPanePosition.Right:
					return OBDELIXWindowLayout.Right;
				case OBDELIXPowerPointTaskPanePosition.Left:
					return OBDELIXWindowLayout.Left;
				default :
					throw new Exception("GetObdelixLayout: The accordance not found.");
			}
		}
		/// <summary>
		/// Either wrapper may be null, for example when no presentation is open; the context then
		/// receives null raw objects. Both wrappers are disposed in the finally block, after the
		/// context args. DoWindowActivate always processes its first call.
		/// </summary>
		internal void ProcessEnableByCOMAddinsDialog() {
			Object rawPresentationHandle = null;
			Object rawDocumentWindowHandle = null;
			PresentationWrapper presentation = this._powerPointApplication.GetActivePresentation();
			DocumentWindowWrapper documentWindow = this._powerPointApplication.GetActiveWindow();
			try {
				if (presentation != null) {
					rawPresentationHandle = presentation.Object;
				}
				if (documentWindow != null) {
					rawDocumentWindowHandle = documentWindow.Object;
				}
				using (PowerPointContextArgs contextArgs = new PowerPointContextArgs(this, rawPresentationHandle, rawDocumentWindowHandle)) {
					this.DoWindowActivate(contextArgs);
				}
			}
			finally {
				if (presentation != null) {
					presentation.Dispose();
				}
				if (documentWindow != null) {
					documentWindow.Dispose();
				}
			}
		}

		/// <summary>
		/// Restore clears all State flags, and isAddinInitialize stays true while setup runs. The
		/// order matters: the wrapper supplies the version, positions load before the initialize
		/// event, and the receiver window exists before forms need its handle. The events, the hook
		/// and the first activation follow.
		/// </summary>
		internal void DoAddinInitialize(object sender, System.EventArgs ea)		{
			Log.AddMessage("DoAddinInitialize");
			try {
				State.Restore();
				State.isAddinInitialize = true;
				this.CreatePowerPointApplicationWrapper();
				if (this.PowerPointApplication == null) {
					Log.AddMessage("This application is not PowerPoint");
					return;
				}
				this.LoadPositionsFromRegistry();
				this.OnOBDELIXInitialize();
				this.CreateReceiverWindow();
				this.CreatePowerPointEvents();
				this.CreateHook();
				this.ProcessEnableByCOMAddinsDialog();
			}
			catch(Exception exc) {
				ExceptionManager.ProcessError(exc, this, GetType().Name + "." + MethodBase.GetCurrentMethod().Name);
			}
			finally {
				// The finally block marks initialization as done even after the non-PowerPoint
				// early return or an exception.
				State.isAddinInitialize = false;
				State.WasAddinInitialize = true;
			}
		}

		internal void DoAddinStartupComplete(object sender, System.EventArgs ea) {
			Log.AddMessage("DoAddinStartupComplete");
			// A Form is created and disposed at once without being shown; nothing else happens on
			// startup complete.
			System.Windows.Forms.Form deactivator = new System.Windows.Forms.Form();
			deactivator.Dispose();
		}

		/// <summary>
		/// isShutdown is true only while the forms are deleted. base.Dispose() calls the virtual
		/// Dispose(true), so the override below runs FullFinalizeClass, and its disposed flag stops
		/// a second run.
		/// </summary>
		internal void DoAddinBeginShutdown(object sender, System.EventArgs e) {
			Log.AddMessage("DoAddinBeginShutdown");
			try {
				State.isShutdown = true;
				this.DeleteAllForms();
			}
			finally {
				State.isShutdown = false;
				base.Dispose();
			}
		}

		/// <summary>
		/// Only logs; teardown happens in DoAddinBeginShutdown and Dispose.
		/// </summary>
		internal void DoAddinFinalize(object sender, System.EventArgs e)	{
			Log.AddMessage("DoAddinFinalize");
		}


		/// <summary>
		/// Two full passes: every item first hides its non-active forms, and only then does any
		/// item hide all of its forms.
		/// </summary>
		private void HideAllForms() {
			int i = 0;
			for (; i < this.Items.Count; i++) {
				this.Items[i].HideAllNotActiveForms();
			}
			i = 0;
			for (; i < this.Items.Count; i++) {
				this.Items[i].HideAllForms();
			}
		}

		/// <summary>
		/// Forms are hidden before they are deleted, item by item.
		/// </summary>
		private void DeleteAllForms() {
			this.HideAllForms();
			for (int i = 0; i < this.Items.Count; i++) {
				this.Items[i].DeleteAllForms();
			}
		}

		private void DeleteFormsForNotVisibleHostHandle() {
			Log.AddMessage("DeleteFormsForNotVisibleHostHandle");
			for (int i = 0; i < this.Items.Count; i++) {
				this.Items[i].DeleteFormsForNotVisibleHostHandle();
			}
		}

		/// <summary>
		/// Stale forms are removed first. Window updates on the host are then locked while forms
		/// are shown, so the host repaints once. Passing IntPtr.Zero in the finally block releases
		/// the lock even if showing throws.
		/// </summary>
		internal void DoProcessContextWindow(PowerPointContextArgs contextArgs) {
			this.DeleteFormsForNotVisibleHostHandle();
			try {
				WindowsAPI.APILockWindowUpdate(contextArgs.HostHandle);
				this.ShowForms(contextArgs);
			}
			finally {
				WindowsAPI.APILockWindowUpdate(IntPtr.Zero);
			}
		}
		/// <summary>
		/// Unlike DoWindowActivate, this path always processes the window, with no first-activation
		/// check.
		/// </summary>
		internal void DoProtectedWindowAactivate(PowerPointContextArgs contextArgs) {
			Log.AddMessage("DoProtectedWindowAactivate");
			this.DoProcessContextWindow(contextArgs);
		}

		/// <summary>
		/// The first call always processes the window. Later calls process it only on v2010; for
		/// example, a second activation under v2007 does nothing.
		/// </summary>
		internal void DoWindowActivate(PowerPointContextArgs contextArgs) {
			if (!this.WasFirstWindowActivateFlag) {
				this.WasFirstWindowActivateFlag = true;
				this.DoProcessContextWindow(contextArgs);
			}
			else {
				if (this.PowerPointVersion == OBDELIXPowerPointVersion.v2010)
				{
					this.DoProcessContextWindow(contextArgs);
				}
			}
		}

		internal void DoHideFormWhenWindowIsDestroyed(IntPtr HostHandle, IntPtr WindowHandle) {
			for (int i = 0; i < this.Items.Count; i++) {
				// Each item hides the forms it holds for the given host handle.
				this.Items[i].HideFormsByHostHandle(HostHandle);
			}
		}

		/// <summary>
		/// CloseForm marks the form hidden by the developer, so ShowForm will not show it again,
		/// and then hides it. DisableItem sets Enabled to false, so ShowForm skips the whole item;
		/// the two flags can both apply.
		/// </summary>
		internal void DoRegionCloseButtonClick(IntPtr formHandle) {
			OBDELIXPowerPointTaskPane customform = this.FindFormByHandle(formHandle);
			try {
				// Fire the OBDELIXCloseButtonClick event
				using (OBDELIXCloseButtonClickEventArgs cancelArgs = new OBDELIXCloseButtonClickEventArgs()) {
					customform.OnOBDELIXCloseButtonClick(cancelArgs);
					if (cancelArgs.CloseForm) {
						customform.MarkHiddenByDeveloper(true);
						customform.ObdelixPPHide(true);
					}
					if (cancelArgs.DisableItem) {
						customform.Item.Enabled = false;
					}
				}
			}
			catch(Exception exc) {
				ExceptionManager.ProcessError(exc, this, GetType().Name + "." + MethodBase.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// The OBDELIXError handlers run first. Unless one of them sets Handled, the error falls
		/// through to the default OBDELIXExceptionManager.DoError.
		/// </summary>
		internal void DoProcessError(Exception e, object sender, string whereHappened) {
			Log.AddWarning(String.Format("ProcessError {0}", whereHappened));
			using (OBDELIXErrorEventArgs errArgs = new OBDELIXErrorEventArgs(e)) {
				this.OnOBDELIXError(errArgs);
				if (!errArgs.Handled) {
					OBDELIXExceptionManager.DoError(e, this, whereHappened);
				}
			}

		}

		internal string WindowClassName {
			get {
				// Returns the top-level frame window class for the detected version. vUnknown, the
				// value before the application wrapper exists, throws.
				switch (this.PowerPointVersion) {
						// PowerPoint2000
					case OBDELIXPowerPointVersion.v2000:
						return "PP9FrameClass";
						// PowerPoint2002/XP
					case OBDELIXPowerPointVersion.v2002:
						return "PP10FrameClass";
						// PowerPoint2003
					case OBDELIXPowerPointVersion.v2003:
						return "PP11FrameClass";
						// PowerPoint2007
					case OBDELIXPowerPointVersion.v2007:
						return "PP12FrameClass";
						// PowerPoint2010
					case OBDELIXPowerPointVersion.v2010:
						return "PPTFrameClass";
					default:
						throw new Exception("Unknown PowerPoint version");
				}
			}
		}

		internal PowerPointApplicationWrapper PowerPointApplication {
			get { return this._powerPointApplication; }
		}
		
		/// <summary>
		/// IntPtr.Zero until the application wrapper exists.
		/// </summary>
		internal IntPtr HostHandle {
			get { 
				if (this.PowerPointApplication != null) {
					return this.PowerPointApplication.HostHandle;
				}
				else {
					return IntPtr.Zero;
				}
			}
		}
		internal Assembly CallingAssembly {
			get { return this.callingAssembly; }
		}

		/// <summary>
		/// vUnknown until DoAddinInitialize creates the wrapper; CreatePowerPointEvents and
		/// WindowClassName throw for that value.
		/// </summary>
		internal OBDELIXPowerPointVersion PowerPointVersion {
			get {
				if (this.PowerPointApplication != null) {
					return this.PowerPointApplication.PowerPointVersion;
				}
				else {
					return OBDELIXPowerPointVersion.vUnknown;
				}
			}
		}
		/// <summary>
		/// Reads a static flag, so every manager instance sees the same value.
		/// </summary>
		internal bool WasAddinInitialize {
			get { return State.WasAddinInitialize; }
		}
		private ADXXReceiverWindow ReceiverWindow {
			get { return this.receiverWindow; }
		}
		private bool AddinModuleWrapperInitialized {
			get { return !(this.addinModuleWrapper == null); }
		}

		private AddinModuleWrapper AddinModuleWrapper {
			get { return this.addinModuleWrapper; }
		}

		/// <summary>
		/// IntPtr.Zero until CreateReceiverWindow runs, and again after DisposeReceiverWindow.
		/// </summary>
		private IntPtr ReceiverWindowHandle {
			get { 
				if (this.ReceiverWindow != null) {
					return this.ReceiverWindow.Handle;
				}
				else {
					return IntPtr.Zero;
				}
			}
		}

		/// <summary>
		/// Set as the first step of Dispose, so later or re-entrant Dispose calls do nothing.
		/// </summary>
		private bool disposed = false;
		private static OBDELIXPowerPointTaskPanesManager singleton = null;

		private PowerPointApplicationWrapper _powerPointApplication = null;
		private ADXXReceiverWindow receiverWindow = null;
		private AddinModuleWrapper addinModuleWrapper = null;
		private OBDELIXPowerPointTaskPanesCollection items = null;
		private System.ComponentModel.Container components = null;

		private ConnectionPointConnector addinModuleConnector = null;
		private AddinEvents addinModuleEvents = null;
		private ConnectionPointConnector powerPointApplicationConnector = null;
		private PowerPointApplicationEvents powerPointApplicationEventsImpl = null;
		private ADXPPHook powerPointHook = null;
		private Assembly callingAssembly = null;

		// Event handlers (wired by the IDE or from inside code)
		private OBDELIXInitializeEventHandler initializeHandler;
		private OBDELIXBeforeTaskPaneInstanceCreateEventHandler beforeTaskPaneInstanceCreateHandler;
		private OBDELIXErrorEventHandler errorHandler;

		/// <summary>
		/// Per instance and never reset here, so only the first DoWindowActivate of a manager is
		/// processed unconditionally.
		/// </summary>
		private bool WasFirstWindowActivateFlag = false;

		///<summary>
		///Represents a State object.
		///</summary>
		///<remarks>
		///A use for the State class members is determining whether your actions are processed manually or from a callback function.
		///</remarks>
		internal class State {
			///<summary>
			///Represents if a add-in is shutting down
			///</summary>
			public static bool isShutdown = false;
			///<summary>
			///Represents if an add-in is initialize at least once
			///</summary>
			public static bool WasAddinInitialize = false;
			///<summary>
			///Represents if an add-in is initializing
			///</summary>
			public static bool isAddinInitialize = false;

			///<summary>
			///Restores all static properties in the State class to the initial state
			///</summary>
			public static void Restore() {
				// DoAddinInitialize calls this first, so WasAddinInitialize reads false until its
				// finally block sets the flag again.
				isShutdown = false;
				WasAddinInitialize = false;
				isAddinInitialize = false;
			}
		}

		///<summary>
		///Initializes a new instance of the OBDELIXPowerPointTaskPanesManager class. 
		///</summary>
		public OBDELIXPowerPointTaskPanesManager() {
			InitializeClass();
		}
		///<summary>
		///Initializes a new instance of the OBDELIXPowerPointTaskPanesManager class with a specified OBDELIXPowerPointTaskPanesManager container.
		///</summary>
		public OBDELIXPowerPointTaskPanesManager(System.ComponentModel.IContainer container)
		{
			// The container disposes the component with itself. This happens before
			// InitializeClass, so registration does not depend on that setup succeeding.
			if (container != null) container.Add(this);

			InitializeClass();
		}

		/// <summary>
		/// Releases the unmanaged and optionally the managed resources used by the OBDELIXPowerPointTaskPanesManager component
		/// </summary>
		/// <param name="disposing"><b>true</b> to release both managed and unmanaged resources; otherwise, <b>false</b> to release only unmanaged resources.</param>
		protected override void Dispose(bool disposing) {
			// The flag is set before any teardown, so the nested call that reaches here through
			// DoAddinBeginShutdown's base.Dispose returns at once.
			if (!this.disposed) {
				this.disposed = true;
				if (!DesignMode) {
					FullFinalizeClass();
				}

				if (disposing) {
					if (components != null) {
						components.Dispose();
					}
				}

				base.Dispose(true);
			}
		}
	} // OBDELIXPowerPointTaskPanesManager class
} // ObroVik.PP namespace
