/*
 * Holds the settings of one Word task pane slot, such as position, header, close button, splitter,
 * region state and drop regions, together with a cache of the OBDELIXWordTaskPane instances
 * created for it, one per host window. The item reaches its manager only through the owning
 * collection, which sets itself on the item when the item is inserted, so FormsManager stays null
 * until then. Instances are created by class name, kept in taskPaneInstances, and later found,
 * hidden or removed by host handle, visibility or active Word window. For drag-and-drop items,
 * Position is saved to and read from the registry.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Reflection;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using ObroVik.Extensions;

namespace ObroVik.WD {
	#region OBDELIXWordTaskPanesCollectionItem

	[ToolboxBitmap(typeof(OBDELIXWordTaskPanesCollectionItem), "OBDELIXWordTaskPanesCollectionItem.bmp")]
	[ToolboxItem(false)]
    [DesignerSerializer("ObroVik.WD.Design.OBDELIXWordTaskPanesCollectionItemCodeDomSerializer, ObroVik.WD.2005.Design", "System.ComponentModel.Design.Serialization.CodeDomSerializer, System.Design")]
    [Designer("ObroVik.WD.Design.OBDELIXWordTaskPanesItemDesigner, ObroVik.WD.2005.Design")]
    [DesignTimeVisible(false)]
    [ComVisible(false)]
    public sealed class OBDELIXWordTaskPanesCollectionItem : System.ComponentModel.Component {
	    
		#region OBDELIXWordTaskPanesCollectionItem implementation

        private bool disposed = false;

	    private bool isHiddenStateAllowed = true;
	    private OBDELIXRegionState defaultRegionState = OBDELIXRegionState.Normal;
        private bool restoreFromMinimizedState = false;
        private bool isDragDropAllowed = false;
        private bool useOfficeThemeForBackground = false;
        private OBDELIXRegionBorderStyle _regionBorder = OBDELIXRegionBorderStyle.FixedSingle;
        /// <summary>
        /// Cache of created task pane instances; every lookup, hide and delete method below walks
        /// this list, and it is replaced only when the item is created or disposed.
        /// </summary>
        internal OBDELIXWordCachedTaskPanesCollection taskPaneInstances = null;

        /// <summary>
        /// A flags value: AddCurrentPositionToAllowedDropPositions ORs the current Position into
        /// it, so bits are added there and never cleared.
        /// </summary>
        private OBDELIXWordAllowedDropPositions allowedDropPositions = OBDELIXWordAllowedDropPositions.Unknown;
		
		#region Constructors
		/// <summary>
		/// Initializes a new instance of the OBDELIXWordTaskPanesCollectionItem class with default 
		/// values.
		/// </summary>
		public OBDELIXWordTaskPanesCollectionItem() {
            // The instance cache must exist before any property setter runs, because several
            // setters iterate or clear it.
            CreateTaskPaneInstances();
		}
		
		/// <summary>
		/// Initializes a new instance of the OBDELIXWordTaskPanesCollectionItem class.
		/// </summary>
		/// <param name="container">The IContainer that contains this OBDELIXWordTaskPanesCollectionItem.  </param>
		public OBDELIXWordTaskPanesCollectionItem(System.ComponentModel.IContainer container) {
		    // A null container is accepted; the item is then just not registered with a container,
		    // which otherwise would dispose it along with its other components.
		    if ( container != null ) {
				container.Add(this);
		    }
            CreateTaskPaneInstances();
		}
		#endregion
		
		#region Dispose realization
		/// <summary>
		/// Dispose  <b>OBDELIXWordTaskPanesCollectionItem</b>.
		/// </summary>
		/// <param name="disposing"></param>
		protected override void Dispose(bool disposing) {
			// The flag makes repeated Dispose calls, such as from both the container and the
			// owning collection, do nothing after the first.
			if (!disposed) {
				disposed = true;  
                // This runs before the cache is disposed, because the collection's Remove calls
                // DeleteAllForms, which walks taskPaneInstances and needs it still in place.
                ReleaseCollection();
                DisposeTaskPaneInstances();
                base.Dispose( disposing );                
			}
		}
		#endregion

        #region Releasing FormsCollection
        internal void ReleaseCollection() {
            if (collection != null) {
                // If the collection already took the item out of its list, Remove finds no index
                // and returns, so this cannot delete forms or remove twice.
                collection.Remove(this);
            }
            collection = null;
        }
        #endregion

        private void CreateTaskPaneInstances() {
            taskPaneInstances = new OBDELIXWordCachedTaskPanesCollection();
            // The public TaskPaneInstances view is built over the cache's own Instances list, so
            // it reflects the same instances the item manages.
            taskPaneInstancesCollection = new OBDELIXWordTaskPaneInstancesCollection(taskPaneInstances.Instances);
        }

        private void DisposeTaskPaneInstances() {
            // Both fields are nulled after disposal, so members that read the cache afterwards
            // find null.
            if (taskPaneInstances != null) { taskPaneInstances.Dispose(); taskPaneInstances = null; }
            if (taskPaneInstancesCollection != null) { taskPaneInstancesCollection.Dispose(); taskPaneInstancesCollection = null; }
        }


        [Browsable(false)]
        [Description("Creates an instance of the OBDELIXWordTaskPane or finds existing an instance and shows it.")]
        public void ShowTaskPane()
        {
            // Logs the call before the try block, so the log entry is written even when showing
            // then fails.
            Log.AddMessage( "ShowTaskPane" );
            try
            {
                // The context gives the host window handle, which is used both to find an existing
                // pane for that host and to show it.
                using (var Context = new WordContextArgs(FormsManager))
                {
                    OBDELIXWordTaskPane form = FindForm(Context.HostHandle);
                    // An existing pane for this host loses its hidden-by-developer mark first, so
                    // the manager's show logic treats it as showable again.
                    if (form != null) { form.MarkHiddenByDeveloper(false); }
                    FormsManager.DoShowForm(this, Context);                  
                }
            }
            catch ( Exception E )
            {
                // Errors are handed to ExceptionManager with the type and method name, and are not
                // rethrown to the caller.
                ExceptionManager.ProcessError( E, this, this.GetType().Name + "." + MethodBase.GetCurrentMethod().Name );
            }
        }

		#region Properties

		#region Collection
        /// <summary>
        /// Gets a value specifying the <see cref="OBDELIXWordTaskPanesCollection"/> which holds the current OBDELIXWordTaskPanesCollectionItem.
        /// </summary>
        [Browsable(false)]
        [Description("Returns the OBDELIXWordTaskPanesCollection which is the parent of the OBDELIXWordTaskPanesCollectionItem.")]
        public OBDELIXWordTaskPanesCollection Collection {
            get { return collection; }
        }

        [Browsable(false)]
        [Description("Returns the collection of created TaskPane instances.")]
        public OBDELIXWordTaskPaneInstancesCollection TaskPaneInstances
        {
            get { return taskPaneInstancesCollection; }
        }

        [Browsable(false)]
        [Description("Returns the current OBDELIXWordTaskPane instance which is currently shown (or hidden).")]
        public OBDELIXWordTaskPane CurrentTaskPaneInstance
        {
            get
            {
                // First tries the active window of the Word window class; a zero handle means none
                // was found that way.
                IntPtr WordWindowHandle = WindowsAPI.GetActiveWindow(Globals.WordWindowClassName);
                if (WordWindowHandle == IntPtr.Zero)
                {
                    WindowWrapper ActiveWindow = FormsManager.WordApplication.GetActiveWindow();
                    try
                    {
                        if (ActiveWindow != null)
                        {
                            // Fallback: searches from the desktop for a Word-class main window
                            // whose caption matches Word's own active window.
                            WordWindowHandle = Extensions.Utils.FindMainWindowInProcess(WindowsAPI.GetDesktopWindow(), ActiveWindow.Caption, Globals.WordWindowClassName, false);
                        }
                    }
                    finally
                    {
                        // The window wrapper is disposed in finally, so it is released even if the
                        // window search throws.
                        if (ActiveWindow != null) { ActiveWindow.Dispose(); }
                    }
                }

                foreach (OBDELIXWordTaskPane TaskPaneInstance in taskPaneInstances)
                {
                    // A pane matches if the Word window handle equals either its own handle or the
                    // Word window it is currently attached to; the first match in cache order is
                    // returned.
                    if (WordWindowHandle == TaskPaneInstance.Handle || WordWindowHandle == TaskPaneInstance.CurrentWordWindowHandle)
                    {
                        return TaskPaneInstance;
                    }
                }
                return null;
            }
        }

        internal OBDELIXWordTaskPane GetCurrentTaskPaneInstance(EmbeddedFormStates EmbeddedFormState)
        {
            IntPtr WordWindowHandle = WindowsAPI.GetActiveWindow(Globals.WordWindowClassName);
            foreach (OBDELIXWordTaskPane TaskPaneInstance in taskPaneInstances)
            {
                // Only the Visible and Active states can match: Visible needs a visible pane,
                // Active needs one both visible and active, and any other state value returns
                // null.
                if ((EmbeddedFormState == EmbeddedFormStates.Visible && TaskPaneInstance.Visible) ||
                    (EmbeddedFormState == EmbeddedFormStates.Active &&  TaskPaneInstance.Visible && TaskPaneInstance.Active))
                {
                    // Unlike CurrentTaskPaneInstance, there is no caption fallback here, so a zero
                    // active-window handle matches only a pane whose handles are also zero.
                    if (WordWindowHandle == TaskPaneInstance.Handle || WordWindowHandle == TaskPaneInstance.CurrentWordWindowHandle)
                    {
                        return TaskPaneInstance;
                    }
                }
            }
            return null;
        }
		#endregion
        #region Position
        /// <summary>
        /// Gets or sets a value specifying the default position the instance of the <b>OBDELIXWordTaskPane</b> specified in the <see cref="TaskPaneClassName"/> property will be embedded into.
        /// </summary>
        [Browsable(true), SupportedInVisualDesigner]
        [DefaultValue(OBDELIXWordTaskPanePosition.Unknown),
        Description("Specifies the position the instance of the OBDELIXWordTaskPane specified in the TaskPaneClassName property will be embedded into.")]
        public OBDELIXWordTaskPanePosition Position
        {
            get { return position; }
            set
            {
                if (position != value)
                {
                    position = value;
                    // Called before the design-mode check, so a drag-and-drop item records the new
                    // position as an allowed drop position at design time as well.
                    AddCurrentPositionToAllowedDropPositions();
                    if (DesignMode) { return; }
                    if (FormsManager != null) {
                        // Skipped while no manager is reachable, that is, before the item is in a
                        // collection; otherwise visible panes are re-shown at the new position.
                        FormsHideShow();
                        if (FormsManager != null && FormsManager.WasAddinInitialize)
                        {
                            // Saves only once the add-in has initialized, so positions set while
                            // loading, including by LoadPositionFromRegistry, are not written back
                            // early.
                            SavePositionToRegistry();
                        }
                    }
                }

            }
        }
        #endregion
        #region AlwaysShowHeader
        /// <summary>
        /// Gets or sets a value specifying whether or not to show the text and button header for a taskpane embedded in a Microsoft Office 2003 applications.
        /// </summary>
        /// <remarks>No effect on taskpanes embedded in Word 2007.</remarks>
        [Browsable(true), SupportedInVisualDesigner]
        [DefaultValue(false), 
        Description("If False and an only instance of an OBDELIXWordTaskPane is shown in Position, the header isn't shown.")]
        public bool AlwaysShowHeader {
            get { return alwaysShowHeader; }
            set {
                if (alwaysShowHeader == value) return;
                alwaysShowHeader = value;
                // While drag-and-drop is allowed the header is forced on after any change, so
                // setting false results in true.
                if (this.IsDragDropAllowed) { alwaysShowHeader = true; }
            }
        }
        #endregion
        #region CloseButton
        /// <summary>
        /// Gets or sets a value specifying whether or not to display the CLOSE button on the header of the TaskPane embedded in Word 2003.
        /// </summary>
        /// <remarks>No effect in Word 2007.</remarks>
        [Browsable(true)]
        [DefaultValue(false),
        Description("If true, the close button will be displayed for every instance of OBDELIXWordTaskPane which class name is specified in the TaskPaneClassName property. When the user clicks the button, the corresponding OBDELIXWordTaskPane fires the OBDELIXCloseButtonClick event.")]
        public bool CloseButton
        {
            get { return closeButtonOnHeader; }
            set
            {
                if (closeButtonOnHeader == value) return;
                closeButtonOnHeader = value;
                // Goes through the AlwaysShowHeader property so its rules apply; setting
                // CloseButton back to false leaves the header as it is.
                if (closeButtonOnHeader == true) { this.AlwaysShowHeader = true; }
            }
        }
        #endregion
        #region IsHiddenStateAllowed
        /// <summary>
        /// Gets or sets a value specifying whether or not it's possible to hide the taskpane embedded in Word 2003.
        /// </summary>
        /// <remarks>No effect in Word 2007.</remarks>
        [Browsable(true)]
        [DefaultValue(true),
        Description("If false, the hidden state will be unavailable through the user interface for the region showing an instance of OBDELIXPowerPointTaskPane whose class name is specified in the TaskPaneClassName property.")]
        public bool IsHiddenStateAllowed
        {
            get { return isHiddenStateAllowed; }
            set
            {
                if (isHiddenStateAllowed == value) return;
                isHiddenStateAllowed = value;
                // Writes the field directly, so unlike the DefaultRegionState setter this does not
                // force the header on when the state becomes Minimized.
                if (isHiddenStateAllowed == false && defaultRegionState == OBDELIXRegionState.Hidden) { defaultRegionState = OBDELIXRegionState.Minimized; }
            }
        }
        #endregion
        #region TaskPaneClassName
        /// <summary>
        /// Gets or sets the class name of <see cref="OBDELIXWordTaskPane"/>, an instance of which is to be shown in a region specified by the <see cref="Position"/> property.
        /// </summary>
        [Browsable(true)]
        [Editor("ObroVik.WD.Design.OBDELIXWdProgIdEditor, ObroVik.WD.2005.Design", typeof(System.Drawing.Design.UITypeEditor))]
        [TypeConverterAttribute("ObroVik.WD.Design.OBDELIXForCheckingPurposesConverter, ObroVik.WD.2005.Design")]
        [DefaultValue(""),
        Description("Returns or sets the class name of an OBDELIXWordTaskPane instances of which will be created and shown by the OBDELIXWordTaskPanesCollectionItem."),
        SupportedInVisualDesigner]
        public string TaskPaneClassName
        {
            get { return taskPaneClassName; }
            set
            {
                // CompareOBDELIXStrings decides equality, so values it treats as equal cause no
                // deletion.
                if (Globals.CompareOBDELIXStrings(taskPaneClassName, value)) return; 
                Log.AddMessage( "OBDELIXWordTaskPanesCollectionItem.SetFormClassName" );
                taskPaneClassName = value;
                // Outside design mode every cached instance is removed, so the next show creates
                // panes of the new class.
                if (DesignMode) { return; }
                DeleteAllForms();
            }
        }
        #endregion
        #region Enabled
        /// <summary>
        /// Gets or sets a value specifying whether OBDELIXWordTaskPane instances are to be created and shown by the current OBDELIXWordTaskPanesCollectionItem at all.
        /// </summary>
        [Browsable(true)]
        [DefaultValue(true),
        Description("If false, no OBDELIXWordTaskPane instances will be created and shown."), SupportedInVisualDesigner]
        public bool Enabled {
            get { return enabled; }
            set { 
                if (enabled == value) return;
                Log.AddMessage( "OBDELIXWordTaskPanesCollectionItem.SetEnabled" );
                enabled = value;
                // Design mode keeps the cache; at run time toggling Enabled either way clears all
                // cached panes.
                if (DesignMode) {return;}
                DeleteAllForms(); 
            }
        }
        #endregion
        #region RegionBorder
        [Browsable(true)]
        [Description("Determines whether to show a frame arround the region or not to show.")]
        [DefaultValue(OBDELIXRegionBorderStyle.FixedSingle)]
        public OBDELIXRegionBorderStyle RegionBorder
        {
            get { return _regionBorder; }
            // Stored only; it reaches the host later, converted in SetAppWindowProperty.
            set { _regionBorder = value; }
        } 
        #endregion
        #endregion

        #region Regions and TaskPanes
        #region Splitter
        /// <summary>
        /// Gets or sets a value specifying the type of the splitter displayed for the region whose state can be controlled by the user.
        /// </summary>
        /// <remarks>No effect in Word 2007.</remarks>
        [Browsable(true),
        DefaultValue(OBDELIXWordSplitter.Standard),
        Description("Specifies the splitter. If this property is set to None, the corresponding OBDELIXWordTaskPane can be resized programmatically.")]
        public OBDELIXWordSplitter Splitter {
            get { return splitter; }
            set {
                // Logged on every set, even when unchanged; panes already shown are not updated
                // here.
                Log.AddMessage( "OBDELIXWordTaskPanesCollectionItem.SetSplitter" );
                splitter = value;
            }
        }
        #endregion

        #region DefaultRegionState
        /// <summary>
        /// Gets or sets a value specifying the state the region (to which the taskpane instances shown by the the current OBDELIXWordTaskPanesCollectionItem are embedded) will have after your add-in is run on a PC AT FIRST TIME !!!
        /// </summary>
        [Browsable(true)]
        [Description("Returns or sets a value of the OBDELIXRegionState type that specify the default state of the region to which the taskpanes created by the current OBDELIXWordTaskPanesCollectionItem will be embedded. The value specified by this property is applied only once - if no ObroVik taskpanes were ever embedded in the regions specified by the current OBDELIXWordTaskPanesCollectionItem when your add-in is run on a given PC for the very first time. In all other circumstances, the state of the region is controlled by the user.")]
        [DefaultValue(OBDELIXRegionState.Normal)]
        public OBDELIXRegionState DefaultRegionState {
            get { return defaultRegionState; }
            set {
                if (value == defaultRegionState) return;
                defaultRegionState = value;
                // Example: with IsHiddenStateAllowed false, setting Hidden stores Minimized, and
                // the next line then turns the header on.
                if (isHiddenStateAllowed == false && defaultRegionState == OBDELIXRegionState.Hidden) { defaultRegionState = OBDELIXRegionState.Minimized; }
                // Uses the property so its drag-and-drop rule still applies.
                if (defaultRegionState == OBDELIXRegionState.Minimized) { this.AlwaysShowHeader = true; }
            }
        }
        #endregion

        #region Tag
        /// <summary>
        /// Gets or sets a string that contains data associated with the item.
        /// </summary>
        [Browsable(true)]
        [Description("Returns or sets a string value that can be used to store data associated with the OBDELIXWordTaskPanesCollectionItem.")]
        [DefaultValue("")]
        public string Tag
        {
            get { return tag; }
            set { tag = value; }
        }
        #endregion

        #region RestoreFromMinimizedState
        [Browsable(true)]
        [Description("Returns or sets a Boolean value specifying the display of the pane created by the current OBDELIXWordTaskPanesCollectionItem when the region is reduced to the size of the form caption (i.e. when it is in the minimized state) and the user clicks on the form caption. If the value is true, the region will be restored to the normal state. If the value is false, the form will pop-up overlaying the adjoining part of the Word window, in which the form is embedded.")]
        [DefaultValue(false)]
        public bool RestoreFromMinimizedState
        {
            get { return restoreFromMinimizedState; }
            set
            {
                if (restoreFromMinimizedState == value) return;
                Log.AddMessage( "SetExpandFromMinimizedState" );
                // Only stored and logged; nothing shown is refreshed here.
                restoreFromMinimizedState = value;
            }
        } 
        #endregion
        #region DragDrop
        #region IsDragDropAllowed
        [DefaultValue(false)]
        [Browsable(true), SupportedInVisualDesigner]
        [Description("Returns or sets a Boolean value specifying if the user can drag-and-drop forms created by the current OBDELIXWordTaskPanesCollectionItem to the regions specified by the AllowedDropRegions property of the same OBDELIXWordTaskPanesCollectionItem.")]
        public bool IsDragDropAllowed {
            get { return isDragDropAllowed; }
            set {
                // There is no equality check, and the header field is set directly; turning
                // drag-and-drop off leaves the header and the allowed positions unchanged.
                isDragDropAllowed = value;
                if (isDragDropAllowed)
                {
                    alwaysShowHeader = true;
                    // Needs the position to be recorded now, because it stays allowed even if
                    // AllowedDropPositions is later replaced.
                    AddCurrentPositionToAllowedDropPositions();
                }
            }
        }
        #endregion
        #region UseOfficeThemeForBackground
        /// <summary>
        /// Gets or sets a value specifying whether or not to use the color of the Office theme to paint the background of embedded task panes.
        /// </summary>
        [Browsable(true)]
        [Description("If set to true, the color of the current Office theme is used to paint the background of OBDELIXWordTaskPane. Otherwise, the color set at design-time is used.")]
        [DefaultValue(false)]
        public bool UseOfficeThemeForBackground
        {
            get { return useOfficeThemeForBackground; }
            set
            {
                if (useOfficeThemeForBackground == value) { return; }
                useOfficeThemeForBackground = value;
                // Switches each cached pane between the theme color and its saved oldBackColor, so
                // turning the option off restores the earlier color.
                foreach (OBDELIXWordTaskPane taskPane in taskPaneInstances)
                {
                    if (taskPane != null)
                    {
                        if (useOfficeThemeForBackground)
                            taskPane.BackColor = taskPane.GetBackColor();
                        else
                            taskPane.BackColor = taskPane.oldBackColor;
                    }
                }
            }
        } 
        #endregion

        #region AllowedDropRegions
        internal void AddCurrentPositionToAllowedDropPositions() {
            // Without drag-and-drop the flags are left alone, so Position changes do not alter
            // them.
            if (IsDragDropAllowed)
                allowedDropPositions |= OBDELIXWordTaskPanesManager.ConvertPositionToAllowedDropPosition(Position);
        }

        [DefaultValue(OBDELIXWordAllowedDropPositions.Unknown)]
        [Browsable(true)]
        [Editor("ObroVik.WD.Design.OBDELIXWordAllowedDropPositionsEditor, ObroVik.WD.2005.Design", typeof(UITypeEditor))]
        [TypeConverter("ObroVik.WD.Design.OBDELIXWordAllowedDropPositionsConvertor, ObroVik.WD.2005.Design")]
        [Description("Returns or sets a value (or a combination of values) of the OBDELIXWordAllowedDropPositions type, specifying the regions to which and from which the user can drag-and-drop the forms created by the current OBDELIXWordTaskPanesCollectionItem.")]
        public OBDELIXWordAllowedDropPositions AllowedDropPositions {
            get { return allowedDropPositions; }
            set {
                if (allowedDropPositions == value) return;
                Log.AddMessage( "OBDELIXWordTaskPaneCollectionItem.SetAllowedDropRegions" );
                allowedDropPositions = value;
                // After assigning, the current position is ORed back in, so a drag-and-drop item
                // cannot drop its own position from the set.
                AddCurrentPositionToAllowedDropPositions();
            }
        }
        #endregion
        #endregion

        #region RegistryHandling
        internal RegistryKey ItemRegistryKey() {
            // A null local key from the manager gives null, and both registry methods then do
            // nothing.
            RegistryKey RK = FormsManager.ObdelixLocalRegistryKey();
            // The subkey name is the type name plus the item's index, for example
            // OBDELIXWordTaskPanesCollectionItem0 for the first item, so reordering items changes
            // which key an item reads.
            return RK == null ? null
                : RK.CreateSubKey(this.GetType().Name + Collection.IndexOf(this).ToString());
        }

        internal void LoadPositionFromRegistry()
        {
            // Positions are persisted only for drag-and-drop items, since only those can be moved
            // by the user.
            if (this.IsDragDropAllowed == false) return;
            RegistryKey RK = ItemRegistryKey();
            if (RK != null)
            {
                try
                {
                    // With no stored value the current position is the default, so the setter sees
                    // no change and does nothing; a stored value runs the full Position setter.
                    Position = (OBDELIXWordTaskPanePosition)RK.GetValue("Position", (int)Position);
                }
                finally { if (RK != null) RK.Close(); }
            }
        }

        internal void SavePositionToRegistry()
        {
            // Same rule as loading: only drag-and-drop items write a position.
            if (IsDragDropAllowed == false) return;
            RegistryKey RK = ItemRegistryKey();
            if (RK != null)
            {
                try
                {
                    // Stored as the enum's integer value, which LoadPositionFromRegistry casts
                    // back.
                    RK.SetValue("Position", (int)Position);
                }
                finally { if (RK != null) RK.Close(); }
            }
        }
        #endregion
		#endregion
		
		#region Methods
		#region Auxiliary methods
		#region AssemblyTaskPaneClassName
        internal string AssemblyTaskPaneClassName {
            get {
                // Each missing link, whether collection, owner or calling assembly, returns the
                // text unknown and not null.
                if (Collection == null) return "unknown";
                if (Collection.Owner == null) return "unknown";
	            if (Collection.Owner.CallingAssembly == null) return "unknown";
                // A dot after the first character marks an already qualified name, which is used
                // as is; otherwise the calling assembly's name is prefixed, so MyPane in assembly
                // AddIn becomes AddIn.MyPane.
                return TaskPaneClassName.IndexOf(".") > 0 ? TaskPaneClassName
	                : Collection.Owner.CallingAssembly.GetName().Name + "." + TaskPaneClassName;
            }
        }
		#endregion
		#region SetAppWindowProperty
		internal void SetAppWindowProperty(WordContextArgs ContextArguments, ref AppWindowProperty appWindowProperty)
		{
            ObdelixItemType ObdelixItemType = FormsManager.GetObdelixItemType(this);
		    // A non-positive item type means no placement, and the caller's structure is then left
		    // untouched.
		    if (ObdelixItemType <= 0) { return; }
		    appWindowProperty.HostHandle = ContextArguments.HostHandle;
		    appWindowProperty.ItemType = (int) ObdelixItemType;
		    // The target application window is derived from the Word version, the item type and
		    // the host handle.
		    appWindowProperty.WindowHandle = ObroVik.Extensions.Utils.GetAppWindowHandle((int)FormsManager.WordVersion, ObdelixItemType, ContextArguments.HostHandle);
		    appWindowProperty.Offset = 0;
		    appWindowProperty.Layout = (int) FormsManager.GetObdelixLayout(this, (ObdelixItemType) appWindowProperty.ItemType);
		    // Offset and container type are always zero from this method.
		    appWindowProperty.ContainerType = 0;
		    appWindowProperty.HostVersion = (int)FormsManager.WordVersion;
            appWindowProperty.Splitter = (int)this.Splitter;
            appWindowProperty.AlwaysShowHeader = this.AlwaysShowHeader;
            appWindowProperty.CloseButton = this.CloseButton;
            // The splitter button follows IsHiddenStateAllowed, so forbidding the hidden state
            // also removes this button.
            appWindowProperty.SplitterButton = isHiddenStateAllowed;
		    appWindowProperty.RegionBorder = (OBDELIXInternalRegionBorderStyle) RegionBorder;
		}
		#endregion
		#region DeleteAllForms
        internal void DeleteAllForms()
        {
            try
            {
                int index = 0;
                // Removing at index and then stepping back keeps the index on the element that
                // slid into the slot: in [A, B, C], A goes, index returns to 0 and B is checked
                // next.
                while (index < taskPaneInstances.Count)
                {
                    // Null entries are skipped and stay in the cache.
                    if (taskPaneInstances[index] != null)
                    {
                        taskPaneInstances.RemoveAt(index);
                        index--;
                    }
                    index++;
                }
            }
            catch (Exception E) { ExceptionManager.ProcessError(E, this, this.GetType().Name + "." + MethodBase.GetCurrentMethod().Name); }
        } 
		#endregion
        #region SetCollection
        internal void SetCollection(OBDELIXWordTaskPanesCollection  collection) {
            this.collection = collection;
        }
        #endregion

        #region FindForm
        internal OBDELIXWordTaskPane FindForm(IntPtr HostHandle)
        {
            foreach (OBDELIXWordTaskPane Form in taskPaneInstances)
            {
                // Returns the first cached pane attached to the host, or null when none is.
                if (Form.HostHandle == HostHandle)
                {
                    return Form;
                }
            }
            return null;
        } 
        #endregion
		#region CreateForm
        internal OBDELIXWordTaskPane CreateTaskPane()
        {
            // Returns null both when no calling assembly is known and when the assembly has no
            // type with the qualified name.
            if (FormsManager.CallingAssembly == null) return null;
            object newObject = null;
            newObject = FormsManager.CallingAssembly.CreateInstance(AssemblyTaskPaneClassName);
            if (newObject == null)
            {
                return null;
            }

            if (newObject is OBDELIXWordTaskPane)
            {
                // The pane enters the cache before Initialize runs, so it can already be found
                // through the item while it initializes.
                taskPaneInstances.Add((OBDELIXWordTaskPane)newObject);
				(newObject as OBDELIXWordTaskPane).Initialize(this.FormsManager, this);
				(newObject as ObroVik.Extensions.OBDELIXForm).UpdateColor((int)FormsManager.WordVersion);
                return newObject as OBDELIXWordTaskPane;
            }

            // A type that exists but does not derive from OBDELIXWordTaskPane is an error and is
            // thrown, not returned as null.
            throw new Exception("The form is not OBDELIXWordTaskPane.");
        } 
		#endregion
		#region DeleteFormsByHostHandle
        internal void DeleteFormsByHostHandle(IntPtr HostHandle)
        {
            try
            {
                int index = 0;
                while (index < taskPaneInstances.Count)
                {
                    // Only panes on the given host that are hidden are removed; a visible pane on
                    // that host is kept.
                    if (taskPaneInstances[index] != null && taskPaneInstances[index].HostHandle == HostHandle)
                    {
                        if (!taskPaneInstances[index].Visible)
                        {
                            taskPaneInstances.RemoveAt(index);
                            index--;
                        }
                    }
                    index++;
                }
            }
            catch (Exception E) { ExceptionManager.ProcessError(E, this, this.GetType().Name + "." + MethodBase.GetCurrentMethod().Name); }
        } 
		#endregion
		#region WordVersion
        internal int WordVersion() {
            // Relies on the item already being in a collection whose owner is set.
            return (int)this.Collection.Owner.WordVersion; 
        } 
		#endregion
        #region HideAllForms
        internal void HideAllForms() {
			for (int index = 0; index < taskPaneInstances.Count; index++)
			{
				if (taskPaneInstances[index] != null) {
					if (taskPaneInstances[index].Visible) {
						// Passes true to the hide call, as every hide call in this class does.
						taskPaneInstances[index].ObdelixWdHide(true);
					}
				}
			}
		}
        #endregion
        #region HideAllNotActiveForms
        internal void HideAllNotActiveForms() {
			for (int index = 0; index < taskPaneInstances.Count; index++)
			{
				if (taskPaneInstances[index] != null) {
					// Uses the non-short-circuit &, so Active is read even for panes that are not
					// visible; only visible, inactive panes are hidden.
					if (taskPaneInstances[index].Visible & !taskPaneInstances[index].Active) {
						taskPaneInstances[index].ObdelixWdHide(true);
					}
				}
			}
		} 
		#endregion
        #region HideFormsForNotVisibleHostHandle
        internal void HideFormsForNotVisibleHostHandle() {
            for (int index = 0; index < taskPaneInstances.Count; index++) {
                if (taskPaneInstances[index] == null)
                    continue;
                // Hides a pane whenever its host window is not visible, whether or not the pane
                // itself is visible.
                if (!WindowsAPI.IsWindowVisible(taskPaneInstances[index].HostHandle))
                    taskPaneInstances[index].ObdelixWdHide(true);
            }
        }
		#endregion
		#region HideFormsByHostHandle
        internal void HideFormsByHostHandle(IntPtr HostHandle) {
			for (int index = 0; index < taskPaneInstances.Count; index++)
			{
                if (taskPaneInstances[index] == null) continue;
                if (taskPaneInstances[index].HostHandle == HostHandle)
                    taskPaneInstances[index].ObdelixWdHide(true);
			}
		} 
		#endregion
        #region DeleteFormsForNotVisibleHostHandle
        internal void DeleteFormsForNotVisibleHostHandle() {
            try {
                int index = 0;
                while (index < taskPaneInstances.Count) {
                    // Removes panes whose host window is no longer visible, using the same
                    // step-back indexing as DeleteAllForms.
                    if (taskPaneInstances[index] != null && !WindowsAPI.IsWindowVisible(taskPaneInstances[index].HostHandle))
                    {
                        taskPaneInstances.RemoveAt(index);
                        index--;
                    }
                    index++;
                }
            }
            catch(Exception E) {ExceptionManager.ProcessError(E, this, this.GetType().Name + "." + MethodBase.GetCurrentMethod().Name);}
		} 
		#endregion
        #region DeleteNotVisibleForms_
        internal void DeleteNotVisibleForms_() {
            try {
                int index = 0;
                while (index < taskPaneInstances.Count) {
                    // Removes every hidden pane on any host; visible panes stay.
                    if (taskPaneInstances[index] != null)
                        if (!taskPaneInstances[index].Visible) {
                            taskPaneInstances.RemoveAt(index);
                            index--;
                        }
                    index++;
                }
            }
            catch (Exception E) { ExceptionManager.ProcessError(E, this, this.GetType().Name + "." + MethodBase.GetCurrentMethod().Name); }
        } 
        #endregion
        #endregion

        #region Internal methods
        #region FormsManager
        private OBDELIXWordTaskPanesManager FormsManager {
            get {
                // Null until the collection's insert hook calls SetCollection, and again after
                // ReleaseCollection.
                if (collection == null) {
                    return null;
                }
                return collection.Owner;
            }
        } 
        #endregion
        #region FormsHideShow
        private void FormsHideShow() {
            try {
                foreach (OBDELIXWordTaskPane Form in taskPaneInstances) {
                    if (Form == null)
                        continue;
                    // Hidden panes are skipped, so a position change moves only what the user can
                    // see.
                    if (!Form.Visible)
                        continue;
                    // Panes with LockVisible set stay where they are and are not hidden.
                    if (Form.LockVisible)
                        continue;
                    // Each pane is hidden and then offered back to the manager, which places it
                    // again according to the item's current settings.
                    Form.ObdelixWdHide(true);
                    FormsManager.TryShow(Form);
                }
            }
            catch (Exception E) { ExceptionManager.ProcessError(E, this, this.GetType().Name + "." + MethodBase.GetCurrentMethod().Name); }
        }
        #endregion
        #endregion
		#endregion
        #region Private members
        
        /// <summary>
        /// Set by SetCollection from the collection's insert hook and cleared in ReleaseCollection;
        /// FormsManager is reached only through it.
        /// </summary>
        private OBDELIXWordTaskPanesCollection collection = null;            

        private OBDELIXWordTaskPanePosition position = OBDELIXWordTaskPanePosition.Unknown;
        private bool enabled = true;
        private bool alwaysShowHeader = false;
        private bool closeButtonOnHeader = false;
        private OBDELIXWordSplitter splitter = OBDELIXWordSplitter.Standard;
        private string tag = string.Empty;
        private string taskPaneClassName = "";
        /// <summary>
        /// Built in CreateTaskPaneInstances and disposed together with taskPaneInstances.
        /// </summary>
        private OBDELIXWordTaskPaneInstancesCollection taskPaneInstancesCollection = null;
        #endregion

        #endregion
	}
	#endregion
}
