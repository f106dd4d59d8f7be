namespace ObroVik.WD {
	using System;
	using System.Reflection;
	using System.Runtime.InteropServices;
	using System.ComponentModel;
	using System.Runtime.CompilerServices;
	using Microsoft.Win32;
	using ObroVik.Extensions;
	using ObroVik.MSO;

	/// <summary>
	/// Represents the OBDELIXWordTaskPanesManager component that shows the task panes of its items in Word windows.
	/// </summary>
	[DesignTimeVisible(true)]
	[ComVisible(true)]
	[ToolboxItem(false)]
	[DefaultProperty("Items")]
	public sealed class OBDELIXWordTaskPanesManager : System.ComponentModel.Component {
		/// <summary>
		/// Host type the add-in module reports for Word.
		/// </summary>
		private const int WordHostType = (int)OBDELIXOfficeHostApp.ohaWord;
		/// <summary>
		/// Registry subkey, under the add-in's key, that holds the Word items' saved positions.
		/// </summary>
		private const string WordFormKey = "ADXWDForm";

		private bool disposed = false;
		private OBDELIXWordTaskPanesCollection items = null;
		private AddinModuleWrapper addinModuleWrapper = null;
		private WordApplicationWrapper wordApplication = null;
		private ConnectionPointConnector addinModuleConnector = null;
		private WordAddinEvents addinModuleEvents = null;
		private ConnectionPointConnector wordApplicationConnector = null;
		private WordApplicationEvents wordApplicationEvents = null;
		private Assembly callingAssembly = null;
		private bool wasAddinInitialize = false;

		///<summary>
		///Initializes a new instance of the OBDELIXWordTaskPanesManager class. 
		///</summary>
		public OBDELIXWordTaskPanesManager() {
			items = new OBDELIXWordTaskPanesCollection(this);
		}
		///<summary>
		///Initializes a new instance of the OBDELIXWordTaskPanesManager class in a container.
		///</summary>
		public OBDELIXWordTaskPanesManager(System.ComponentModel.IContainer container) : this() {
			if (container != null) container.Add(this);
		}

		/// <summary>
		/// A collection of items, each naming the task pane class to embed and where.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public OBDELIXWordTaskPanesCollection Items {
			get { return items; }
		}

		/// <summary>
		/// Joins the manager to the add-in module's events. The assembly of the caller is the one
		/// the task pane classes are created from. A null owner or a second call is reported through
		/// ProcessError.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public void SetOwner(object AddinModule) {
			try {
				if (DesignMode) return;
				Log.AddMessage("OBDELIXWordTaskPanesManager.SetOwner");
				if (AddinModule == null) {
					throw new ArgumentException("Can not initialize owner to null");
				}
				if (addinModuleWrapper != null) {
					throw new Exception("Effort set initialized owner");
				}
				addinModuleWrapper = new AddinModuleWrapper(AddinModule);
				callingAssembly = Assembly.GetCallingAssembly();
				addinModuleEvents = new WordAddinEvents(this);
				addinModuleConnector = new ConnectionPointConnector(addinModuleEvents, addinModuleWrapper.AddinModuleObj, new Guid("441D6D15-71C6-43f7-89AF-B56EA1516DAE"));
			}
			catch (Exception exc) {
				ExceptionManager.ProcessError(exc, this, GetType().Name + "." + MethodBase.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// Returns the add-in module the component is located on.
		/// </summary>
		[Browsable(false)]
		public object AddinModule {
			get { return addinModuleWrapper != null ? addinModuleWrapper.AddinModuleObj : null; }
		}

		/// <summary>
		/// Returns a reference to Word.Application.
		/// </summary>
		[Browsable(false)]
		public object WordAppObj {
			get { return wordApplication != null ? wordApplication.Object : null; }
		}

		internal bool DesignModeInternal {
			get { return DesignMode; }
		}
		internal Assembly CallingAssembly {
			get { return callingAssembly; }
		}
		internal WordApplicationWrapper WordApplication {
			get { return wordApplication; }
		}
		internal bool WasAddinInitialize {
			get { return wasAddinInitialize; }
		}
		/// <summary>
		/// vUnknown until the add-in has initialised in Word.
		/// </summary>
		internal OBDELIXHostVersion WordVersion {
			get { return wordApplication != null ? wordApplication.WordVersion : OBDELIXHostVersion.vUnknown; }
		}

		internal static OBDELIXWordAllowedDropPositions ConvertPositionToAllowedDropPosition(OBDELIXWordTaskPanePosition Position) {
			switch (Position) {
				case OBDELIXWordTaskPanePosition.Left:
					return OBDELIXWordAllowedDropPositions.Left;
				case OBDELIXWordTaskPanePosition.Top:
					return OBDELIXWordAllowedDropPositions.Top;
				case OBDELIXWordTaskPanePosition.Right:
					return OBDELIXWordAllowedDropPositions.Right;
				case OBDELIXWordTaskPanePosition.Bottom:
					return OBDELIXWordAllowedDropPositions.Bottom;
				default:
					return OBDELIXWordAllowedDropPositions.Unknown;
			}
		}

		/// <summary>
		/// Word panes are embedded beside the document area.
		/// </summary>
		internal ObdelixItemType GetObdelixItemType(OBDELIXWordTaskPanesCollectionItem Item) {
			return ObdelixItemType.WDDocument;
		}

		internal OBDELIXWindowLayout GetObdelixLayout(OBDELIXWordTaskPanesCollectionItem Item, ObdelixItemType ItemType) {
			switch (Item.Position) {
				case OBDELIXWordTaskPanePosition.Left:
					return OBDELIXWindowLayout.Left;
				case OBDELIXWordTaskPanePosition.Top:
					return OBDELIXWindowLayout.Top;
				case OBDELIXWordTaskPanePosition.Right:
					return OBDELIXWindowLayout.Right;
				case OBDELIXWordTaskPanePosition.Bottom:
					return OBDELIXWindowLayout.Bottom;
				default:
					throw new Exception("GetObdelixLayout: The accordance not found.");
			}
		}

		/// <summary>
		/// The form subkey under the add-in module's key, or null without an owner or key. The
		/// caller closes it.
		/// </summary>
		internal RegistryKey ObdelixLocalRegistryKey() {
			if (AddinModule != null) {
				RegistryKey addinKey = AddinModuleWrapper.GetRegistryKey(AddinModule);
				if (addinKey != null) {
					try {
						return addinKey.CreateSubKey(WordFormKey);
					}
					finally {
						addinKey.Close();
					}
				}
			}
			return null;
		}

		internal void LoadPositionsFromRegistry() {
			foreach (OBDELIXWordTaskPanesCollectionItem Item in Items) {
				if (Item.IsDragDropAllowed) {
					Item.LoadPositionFromRegistry();
				}
			}
		}

		internal void TryShow(OBDELIXWordTaskPane form) {
			if (!form.Visible) {
				using (WordContextArgs contextArgs = new WordContextArgs(this)) {
					DoShowForm(form.Item, contextArgs);
				}
			}
		}

		/// <summary>
		/// Creates the item's pane for the host window, or throws when its class cannot be created.
		/// </summary>
		internal OBDELIXWordTaskPane CreateTaskPaneInstance(OBDELIXWordTaskPanesCollectionItem Item, IntPtr HostHandle) {
			OBDELIXWordTaskPane pane = Item.CreateTaskPane();
			if (pane == null) {
				throw new Exception(String.Format("A {0} task pane has not been created.", Item.TaskPaneClassName));
			}
			pane.SetHostHandle(HostHandle);
			return pane;
		}

		/// <summary>
		/// Shows the item's pane in the context's Word window, creating it first. Items with an
		/// Unknown position, no class name or Enabled false are skipped, and so are panes a
		/// developer hid.
		/// </summary>
		internal void DoShowForm(OBDELIXWordTaskPanesCollectionItem Item, WordContextArgs ContextArgs) {
			Log.AddMessage("DoShowForm");
			bool showForm = (Item.Position != OBDELIXWordTaskPanePosition.Unknown)
				&& (Item.TaskPaneClassName.Length > 0)
				&& (Item.Enabled);
			if (!showForm) {
				return;
			}
			try {
				AppWindowProperty property = new AppWindowProperty();
				Item.SetAppWindowProperty(ContextArgs, ref property);
				if ((long)property.WindowHandle > 0) {
					OBDELIXWordTaskPane form = Item.FindForm(ContextArgs.HostHandle);
					if (form == null) {
						form = CreateTaskPaneInstance(Item, ContextArgs.HostHandle);
					}
					if (!form.Visible && !form.IsHiddenByDeveloper && !form.Injected) {
						form.ObdelixWdShow(property, true);
					}
				}
			}
			catch (Exception exc) {
				ExceptionManager.ProcessError(exc, this, GetType().Name + "." + MethodBase.GetCurrentMethod().Name);
			}
		}

		/// <summary>
		/// Panes whose Word window went away are deleted before the items' panes are shown in the
		/// activated window.
		/// </summary>
		internal void DoWindowActivate(WordContextArgs contextArgs) {
			for (int i = 0; i < Items.Count; i++) {
				Items[i].DeleteFormsForNotVisibleHostHandle();
			}
			if (contextArgs.HostHandle == IntPtr.Zero) return;
			for (int i = 0; i < Items.Count; i++) {
				DoShowForm(Items[i], contextArgs);
			}
		}

		/// <summary>
		/// Outside Word the manager stays inert. WasAddinInitialize is set even when initialisation
		/// fails.
		/// </summary>
		internal void DoAddinInitialize() {
			Log.AddMessage("OBDELIXWordTaskPanesManager.DoAddinInitialize");
			try {
				if (addinModuleWrapper.HostType != WordHostType) {
					Log.AddMessage("This application is not Word");
					return;
				}
				wordApplication = new WordApplicationWrapper(addinModuleWrapper.HostApplication);
				LoadPositionsFromRegistry();
				wordApplicationEvents = new WordApplicationEvents(this);
				wordApplicationConnector = new ConnectionPointConnector(wordApplicationEvents, wordApplication.Object, new Guid("00020A01-0000-0000-C000-000000000046"));
				// The add-in may be loaded into a running Word whose window is already active.
				using (WordContextArgs contextArgs = new WordContextArgs(this)) {
					DoWindowActivate(contextArgs);
				}
			}
			catch (Exception exc) {
				ExceptionManager.ProcessError(exc, this, GetType().Name + "." + MethodBase.GetCurrentMethod().Name);
			}
			finally {
				wasAddinInitialize = true;
			}
		}

		/// <summary>
		/// Every pane is hidden and deleted, then the component is disposed.
		/// </summary>
		internal void DoAddinBeginShutdown() {
			Log.AddMessage("OBDELIXWordTaskPanesManager.DoAddinBeginShutdown");
			try {
				for (int i = 0; i < Items.Count; i++) {
					Items[i].HideAllForms();
				}
				for (int i = 0; i < Items.Count; i++) {
					Items[i].DeleteAllForms();
				}
			}
			finally {
				Dispose();
			}
		}

		/// <summary>
		/// Connectors are detached before the sinks they call, and the items go first.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if (!disposed) {
				disposed = true;
				if (!DesignMode) {
					try {
						if (items != null) { items.Dispose(); items = null; }
						if (wordApplicationConnector != null) { wordApplicationConnector.Dispose(); wordApplicationConnector = null; }
						wordApplicationEvents = null;
						if (addinModuleConnector != null) { addinModuleConnector.Dispose(); addinModuleConnector = null; }
						addinModuleEvents = null;
						if (addinModuleWrapper != null) { addinModuleWrapper.Dispose(); addinModuleWrapper = null; }
						if (wordApplication != null) { wordApplication.Dispose(); wordApplication = null; }
						callingAssembly = null;
					}
					catch (Exception exc) {
						ExceptionManager.ProcessError(exc, this, GetType().Name + "." + MethodBase.GetCurrentMethod().Name);
					}
				}
				base.Dispose(disposing);
			}
		}
	}
}
