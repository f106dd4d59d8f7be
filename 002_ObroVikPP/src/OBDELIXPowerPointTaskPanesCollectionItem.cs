/*
 * Describes one kind of PowerPoint task pane (which class to instantiate, where to dock it and how
 * its region and header behave) and keeps the cache of pane instances created from that
 * description. The item learns its OBDELIXPowerPointTaskPanesCollection through SetCollection when
 * inserted, and reaches its OBDELIXPowerPointTaskPanesManager only through that collection's
 * Owner, so most runtime members need the item to sit in a collection that has an owner. Panes are
 * created by reflection from the manager's calling assembly, stored in the cache, and later found
 * by host or window handle, hidden, re-shown or removed. Property setters keep related settings
 * consistent: a close button, drag-and-drop or a minimized default state forces the header on, and
 * the current position is folded into the allowed drop positions. With drag-and-drop on, the
 * position is kept per item in a registry subkey.
 */
using System;
using System.Drawing;
using System.Drawing.Design;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Windows.Forms;
using System.Reflection;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using ObroVik.Extensions;

namespace ObroVik.PP
{
    /// <summary>
	/// Holds the definition for a TaskPanes.
	/// </summary>
    [
    ToolboxItem(false),
    ToolboxBitmap(typeof(OBDELIXPowerPointTaskPanesCollectionItem), "OBDELIXPowerPointTaskPanesCollectionItem.bmp"),
    Designer("ObroVik.PP.Design.OBDELIXPowerPointTaskPanesItemDesigner, ObroVik.PP.2005.Design"),
    DesignerSerializer("ObroVik.PP.Design.OBDELIXPowerPointTaskPanesCollectionItemCodeDomSerializer, ObroVik.PP.2005.Design", "System.ComponentModel.Design.Serialization.CodeDomSerializer, System.Design"),
    DesignTimeVisible(false),
    ComVisible(false)
    ]
    public sealed class OBDELIXPowerPointTaskPanesCollectionItem : Component
    {
        /// <summary>
        /// Guards Dispose so that releasing the collection and tearing down the cache happen at
        /// most once.
        /// </summary>
        internal bool disposed = false;
        private bool isHiddenStateAllowed = true;
        private OBDELIXRegionState defaultRegionState = OBDELIXRegionState.Normal;
        private bool restoreFromMinimizedState = false;
        private bool isDragDropAllowed = false;
        private bool useOfficeThemeForBackground = false;
        /// <summary>
        /// Flag set of drop targets; AddCurrentPositionToAllowedDropPositions ORs the current
        /// Position into it whenever drag-and-drop is allowed.
        /// </summary>
        private OBDELIXPowerPointAllowedDropPositions allowedDropPositions = OBDELIXPowerPointAllowedDropPositions.Unknown;
        private OBDELIXRegionBorderStyle _regionBorder = OBDELIXRegionBorderStyle.FixedSingle;

	    /// <summary>
	    /// Cache of pane instances filled by CreateTaskPane; it stays null when the constructor saw
	    /// design mode, so the runtime members that read it assume a non-design context.
	    /// </summary>
	    private OBDELIXPowerPointCachedTaskPanesCollection taskPaneInstances = null;
	    /// <summary>
	    /// Back-reference to the collection that currently holds the item; FormsManager, the
	    /// registry key name and AssemblyTaskPaneClassName all go through it.
	    /// </summary>
	    private OBDELIXPowerPointTaskPanesCollection collection = null;
	    private OBDELIXPowerPointTaskPanePosition _position = OBDELIXPowerPointTaskPanePosition.Unknown;
	    private bool enabled = true;
	    private bool alwaysShowHeader = false;
	    private bool closeButtonOnHeader = false;
	    private OBDELIXPowerPointSplitter splitter = OBDELIXPowerPointSplitter.Standard;
	    private string tag = string.Empty;
	    /// <summary>
	    /// Either a bare class name, which gets the calling assembly's name in front, or a name
	    /// with a dot, which is used as is; see AssemblyTaskPaneClassName.
	    /// </summary>
	    private string taskPaneClassName = "";
	    /// <summary>
	    /// Public view built over the cache's Instances in CreateTaskPaneInstances and exposed
	    /// through TaskPaneInstances.
	    /// </summary>
	    private OBDELIXPowerPointTaskPaneInstancesCollection taskPaneInstancesCollection = null;

		/// <summary>
		/// Constructs a new OBDELIXPowerPointTaskPanesCollectionItem.
		/// </summary>
		public OBDELIXPowerPointTaskPanesCollectionItem()
        {

            // Without a container the component has no site yet, so DesignMode is false here and
            // the cache is always created.
            if (!DesignMode)
            {
                CreateTaskPaneInstances();
            }
        }

        /// <summary>
        /// Constructs a new OBDELIXPowerPointTaskPanesCollectionItem.
        /// </summary>
        /// <param name="container">The container the component is added to.</param>
        public OBDELIXPowerPointTaskPanesCollectionItem(System.ComponentModel.IContainer container)
        {
            // Adding the component to the container gives it a site, which lets the DesignMode
            // check below see a design-time site and skip creating the cache.
            if (container != null)
                container.Add(this);

            if (!DesignMode)
            {
                CreateTaskPaneInstances();
            }
        }

        /// <summary>
        /// Called from the collection's OnInsertComplete, so the last collection the item was added
        /// to wins; adding the item to a copy made by Copy points it at that copy.
        /// </summary>
        internal void SetCollection(OBDELIXPowerPointTaskPanesCollection collection)
        {
            this.collection = collection;
        }

        /// <summary>
        /// Collection.Remove deletes all of this item's forms before dropping it from the list. It
        /// does nothing when the item is no longer in that list, as happens when Clear has already
        /// removed it before disposing it.
        /// </summary>
        internal void ReleaseCollection()
        {
            if (collection != null)
                collection.Remove(this);
            collection = null;
        }

        /// <summary>
        /// Order matters here. Releasing the collection first removes the cached forms through
        /// DeleteAllForms while the cache still exists. Only then are the cache and its wrapper
        /// disposed and set to null.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!disposed)
            {
                disposed = true;
                ReleaseCollection();
                DisposeTaskPaneInstances();
                base.Dispose(disposing);
            }
        }

        private void CreateTaskPaneInstances()
        {
            // The wrapper is built over the new cache's Instances, so the two are created together
            // here and torn down together in DisposeTaskPaneInstances.
            taskPaneInstances = new OBDELIXPowerPointCachedTaskPanesCollection();
            taskPaneInstancesCollection = new OBDELIXPowerPointTaskPaneInstancesCollection(taskPaneInstances.Instances);
        }
        private void DisposeTaskPaneInstances()
        {
            if (taskPaneInstances != null)
            {
                taskPaneInstances.Dispose();
                taskPaneInstances = null;
            }
            if (taskPaneInstancesCollection != null)
            {
                taskPaneInstancesCollection.Dispose();
                taskPaneInstancesCollection = null;
            }
        }
        /// <summary>
		/// Creates an instance of the OBDELIXPowerPointTaskPane or finds existing an instance and shows it.
		/// </summary>
        [
        Browsable(false),
        Description("Creates an instance of the OBDELIXPowerPointTaskPane or finds existing an instance and shows it.")
        ]
		public void ShowTaskPane()
		{
			Log.AddMessage("OBDELIXPowerPointTaskPane.CreateTaskPaneInstance");
            try
            {
                // ContextArguments is built from the manager and disposed when the using block
                // ends; its HostHandle identifies the PowerPoint window the pane belongs to.
                using (PowerPointContextArgs ContextArguments = new PowerPointContextArgs(this.FormsManager))
                {
                    // An existing pane for this host has its hidden-by-developer mark cleared
                    // before ShowForm runs; when there is no such pane, only ShowForm runs.
                    OBDELIXPowerPointTaskPane form = this.FindForm(ContextArguments.HostHandle);
                    if (form != null)
                        form.MarkHiddenByDeveloper(false);
                    FormsManager.ShowForm(this, ContextArguments);
                }

            }
            catch (Exception e)
            {
                // A failure anywhere in the block is handed to ExceptionManager.ProcessError with
                // a type-and-method label such as
                // "OBDELIXPowerPointTaskPanesCollectionItem.ShowTaskPane".
                ExceptionManager.ProcessError(e, this, this.GetType().Name + "." + MethodInfo.GetCurrentMethod().Name);
            }
		}

        /// <summary>
		/// Returns the OBDELIXPowerPointTaskPanesCollection which is the parent of the OBDELIXPowerPointTaskPanesCollectionItem.
		/// </summary>
        [
        Browsable(false),
        Description("Returns the OBDELIXPowerPointTaskPanesCollection which is the parent of the OBDELIXPowerPointTaskPanesCollectionItem.")
        ]
        public OBDELIXPowerPointTaskPanesCollection Collection
        {
            get { return collection; }
        }

        /// <summary>
        /// Matches against the active window of the manager's window class. A form counts when that
        /// handle equals either the form's own handle or the PowerPoint window it is currently
        /// attached to.
        /// </summary>
        internal OBDELIXPowerPointTaskPane GetCurrentTaskPaneInstance(EmbeddedFormStates EmbeddedFormState)
		{
            IntPtr handle = WindowsAPI.GetActiveWindow(this.FormsManager.WindowClassName);

            foreach (OBDELIXPowerPointTaskPane form in TaskPaneInstances)
            {
                // Only two states are handled: Visible needs form.Visible, and Active needs both
                // Visible and Active. Any other state matches no form, so the method returns null.
                if ((EmbeddedFormState == EmbeddedFormStates.Visible && form.Visible) ||
                    (EmbeddedFormState == EmbeddedFormStates.Active && form.Visible && form.Active))
                {
                    if (handle == form.Handle || handle == form.CurrentPowerPointWindowHandle)
                    {
                        return form;
                    }
                }
            }
            return null;
		}

        /// <summary>
		/// Creates an instance of the OBDELIXExcelTaskPane and shows it. If the instance exists, fires an exception.
		/// </summary>
        [
        Browsable(false),
        Description("Creates an instance of the OBDELIXExcelTaskPane and shows it. If the instance exists, fires an exception.")
        ]
        public OBDELIXPowerPointTaskPane CreateTaskPaneInstance()
		{
			Log.AddMessage("OBDELIXPowerPointTaskPane.CreateTaskPaneInstance");
            using (PowerPointContextArgs ContextArguments = new PowerPointContextArgs(FormsManager))
            {
                try
                {

                    // The exception thrown here is caught by the catch just below, so when an
                    // instance already exists the error goes through ProcessError and the method
                    // returns null instead of creating a second pane.
                    if (this.taskPaneInstances.Count > 0)
                        throw new Exception("An instance of OBDELIXPowerPointTaskPane already exists.");
                    return this.FormsManager.CreateTaskPaneInstance(this, ContextArguments.HostHandle);
                }
                catch (Exception e)
                {
                    ExceptionManager.ProcessError(e, this, this.GetType().Name + "." + MethodInfo.GetCurrentMethod().Name);
                    return null;
                }
            }
		}

		/// <summary>
		/// Returns the current OBDELIXPowerPointTaskPane instance which is currently shown (or hidden).
		/// </summary>
        [
        Browsable(false),
        Description("Returns the current OBDELIXPowerPointTaskPane instance which is currently shown (or hidden).")
        ]
        public OBDELIXPowerPointTaskPane TaskPaneInstance
		{
			get
			{
                // At design time there is no cache, so the property is always null.
                if (!DesignMode)
                {
                    // Before PowerPoint 2010 no window matching is done: the first cached instance
                    // is returned, or null when the cache is empty.
                    if (PowerPointVersion < (int)OBDELIXPowerPointVersion.v2010)
                    {
                        if (this.taskPaneInstances.Count > 0)
                            return this.taskPaneInstances[0];
                        else
                            return null;
                    }

                    IntPtr handle = WindowsAPI.GetActiveWindow(this.FormsManager.WindowClassName);

                    // When no active window of the manager's class is found, the active document
                    // window's caption is used instead. The search starts from the desktop window
                    // for a top-level PowerPoint window with that caption and the version-specific
                    // window class.
                    if(handle == IntPtr.Zero)
                    {
                        DocumentWindowWrapper docWindow = this.FormsManager.PowerPointApplication.GetActiveWindow();
                        try
                        {
                            if (docWindow != null)
                                handle = Utils.FindMainWindowInProcess(WindowsAPI.GetDesktopWindow(), docWindow.Caption, Utils.PowerPointWindowClass((int)this.FormsManager.PowerPointVersion), false);
                        }
                        finally
                        {
                            // The document window wrapper is disposed even if the search throws.
                            if (docWindow != null)
                                docWindow.Dispose();
                        }
                    }

                    // Uses the same handle rule as GetCurrentTaskPaneInstance but does not check
                    // visibility, so a hidden pane belonging to the active window is also
                    // returned.
                    foreach (OBDELIXPowerPointTaskPane form in this.taskPaneInstances)
                    {
                        if (handle == form.Handle || handle == form.CurrentPowerPointWindowHandle)
                        {
                            return form;
                        }
                    }
                    return null;
                }
                else
                    return null;
			}
		}

		/// <summary>
		/// Returns the collection of created TaskPane instances.
		/// </summary>
        [
        Browsable(false),
        Description("Returns the collection of created TaskPane instances.")
        ]
        public OBDELIXPowerPointTaskPaneInstancesCollection TaskPaneInstances
		{
			get { return taskPaneInstancesCollection; }
		}

		/// <summary>
		/// Specifies the position the instance of the OBDELIXPowerPointTaskPane specified in the TaskPaneClassName property will be embedded into.
		/// </summary>
        [
        Browsable(true),
        DefaultValue(OBDELIXPowerPointTaskPanePosition.Unknown),
        SupportedInVisualDesigner,
        Description("Specifies the position the instance of the OBDELIXPowerPointTaskPane specified in the TaskPaneClassName property will be embedded into.")
        ]
        public OBDELIXPowerPointTaskPanePosition Position
		{
			get { return _position; }
			set
			{
				// The change check stops an unchanged value from re-showing forms or writing to
				// the registry.
				if (_position != value)
				{
					_position = value;
                    // Runs before the forms are re-shown, so the new position is already an
                    // allowed drop target while drag-and-drop is on.
                    AddCurrentPositionToAllowedDropPositions();

                    if (!DesignMode)
                    {
                        // Visible, unlocked forms are hidden and shown again so that they follow
                        // the new position.
                        FormsHideShow();
                        // LoadPositionFromRegistry also assigns through this setter, so a position
                        // is written to the registry only once the manager reports
                        // WasAddinInitialize.
                        if (FormsManager != null && FormsManager.WasAddinInitialize)
                            SavePositionToRegistry();
                    }
				}
			}
		}

        /// <summary>
        /// If False and an only instance of an OBDELIXPowerPointTaskPane is shown in Position, the header isn't shown.
        /// </summary>
        [
        Browsable(true),
        DefaultValue(false),
        SupportedInVisualDesigner,
        Description("If False and an only instance of an OBDELIXPowerPointTaskPane is shown in Position, the header isn't shown.")
        ]
        public bool AlwaysShowHeader
		{
			get { return alwaysShowHeader; }
			set
			{
				// Setting false does not stick while drag-and-drop, a minimized default state or
				// the close button is on, because the three checks below put the field back to
				// true. For example, with CloseButton true, AlwaysShowHeader = false leaves the
				// field true.
				if (alwaysShowHeader != value)
				{
					alwaysShowHeader = value;

					if (IsDragDropAllowed)
						alwaysShowHeader = true;
					if (defaultRegionState == OBDELIXRegionState.Minimized)
						alwaysShowHeader = true;
                    if (closeButtonOnHeader)
                        alwaysShowHeader = true;
				}
			}
		}

		/// <summary>
		/// If true, the close button will be displayed for every instance of OBDELIXPowerPointTaskPane which class name is specified in the TaskPaneClassName property. When the user clicks the button, the corresponding OBDELIXPowerPointTaskPane fires the OBDELIXCloseButtonClick event.
		/// </summary>
		[
		Browsable(true),
		DefaultValue(false),
		Description("If true, the close button will be displayed for every instance of OBDELIXPowerPointTaskPane which class name is specified in the TaskPaneClassName property. When the user clicks the button, the corresponding OBDELIXPowerPointTaskPane fires the OBDELIXCloseButtonClick event.")
		]
		public bool CloseButton
		{
			get { return closeButtonOnHeader; }
			set
			{
				if (closeButtonOnHeader != value)
				{
					closeButtonOnHeader = value;
					// Turning the button on goes through the AlwaysShowHeader setter; turning it
					// off leaves the header setting as it is.
					if (closeButtonOnHeader)
						AlwaysShowHeader = true;
				}
			}
		}
        /// <summary>
        /// If false, the hidden state will be unavailable through the user interface for the region showing an instance of OBDELIXPowerPointTaskPane whose class name is specified in the TaskPaneClassName property.
        /// </summary>
        [
        Browsable(true),
        DefaultValue(true),
        Description("If false, the hidden state will be unavailable through the user interface for the region showing an instance of OBDELIXPowerPointTaskPane whose class name is specified in the TaskPaneClassName property.")
        ]
        public bool IsHiddenStateAllowed
        {
            get { return isHiddenStateAllowed; }
            set
            {
                if (isHiddenStateAllowed != value)
                {
                    isHiddenStateAllowed = value;
                    // Hidden is not a valid default when the hidden state is disallowed, so the
                    // default falls back to Minimized. This writes the field directly, so the
                    // DefaultRegionState setter's header rule does not run here.
                    if (!isHiddenStateAllowed && defaultRegionState == OBDELIXRegionState.Hidden)
                        defaultRegionState = OBDELIXRegionState.Minimized;
                }
            }
        }
        /// <summary>
        /// Returns or sets the class name of an OBDELIXPowerPointTaskPane instances of which will be created and shown by the OBDELIXPowerPointTaskPanesCollectionItem.
        /// </summary>
        [
        Browsable(true),
        DefaultValue(""),
        SupportedInVisualDesigner,
        TypeConverterAttribute("ObroVik.PP.Design.OBDELIXForCheckingPurposesConverter, ObroVik.PP.2005.Design"),
        Editor("ObroVik.PP.Design.OBDELIXWdProgIdEditor, ObroVik.PP.2005.Design", typeof(UITypeEditor)),
        Description("Returns or sets the class name of an OBDELIXPowerPointTaskPane instances of which will be created and shown by the OBDELIXPowerPointTaskPanesCollectionItem.")
        ]
        public string TaskPaneClassName
		{
			get { return taskPaneClassName; }
			set
			{
				// The comparison goes through Globals.CompareOBDELIXStrings rather than ==, so
				// only values that it treats as different count as a change.
				if (!Globals.CompareOBDELIXStrings(taskPaneClassName, value))
				{
					Log.AddMessage("OBDELIXPowerPointTaskPanesCollectionItem.SetFormClassName");
					taskPaneClassName = value;
					// At runtime the cached panes were built from the old class name, so all of
					// them are deleted from the cache.
					if (!DesignMode)
						DeleteAllForms();
				}
			}
		}
		
		/// <summary>
		/// If false, no OBDELIXPowerPointTaskPane instances will be created and shown.
		/// </summary>
		[
        SupportedInVisualDesigner,
		Browsable(true),
		DefaultValue(true),
		Description("If false, no OBDELIXPowerPointTaskPane instances will be created and shown.")
		]
		public bool Enabled
		{
			get	{ return this.enabled; }
			set
			{
				if (this.enabled != value)
				{
					Log.AddMessage("OBDELIXPowerPointTaskPanesCollectionItem.SetEnabled");
					this.enabled = value;
					// At runtime, both enabling and disabling delete every cached form.
					if (!DesignMode)
						DeleteAllForms();
				}
			}
		}

        /// <summary>
        /// Specifies the splitter. If this property is set to None, the corresponding OBDELIXPowerPointTaskPane can be resized programmatically.
        /// </summary>
		[
        Browsable(true),
        DefaultValue(OBDELIXPowerPointSplitter.Standard),
        Description("Specifies the splitter. If this property is set to None, the corresponding OBDELIXPowerPointTaskPane can be resized programmatically.")
        ]
        public OBDELIXPowerPointSplitter Splitter
		{
			get { return this.splitter; }
			set
			{
				// Unlike most setters here there is no change check, so every assignment is logged
				// even when the value is the same.
				Log.AddMessage("OBDELIXPowerPointTaskPanesCollectionItem.SetSplitter");
				this.splitter = value;
			}
		}

        /// <summary>
        /// Returns or sets a value of the OBDELIXRegionState type that specify the default state of the region to which the forms created by the current OBDELIXPowerPointTaskPanesCollectionItem will be embedded. The value specified by this property is applied only once - if no ObroVik forms were ever embedded in the regions specified by the current OBDELIXPowerPointTaskPanesCollectionItem when your add-in is run on a given PC for the very first time. In all other circumstances, the state of the region is controlled by the user.
        /// </summary>
        [
        Browsable(true),
        DefaultValue(OBDELIXRegionState.Normal),
        Description("Returns or sets a value of the OBDELIXRegionState type that specify the default state of the region to which the forms created by the current OBDELIXPowerPointTaskPanesCollectionItem will be embedded. The value specified by this property is applied only once - if no ObroVik forms were ever embedded in the regions specified by the current OBDELIXPowerPointTaskPanesCollectionItem when your add-in is run on a given PC for the very first time. In all other circumstances, the state of the region is controlled by the user.")
        ]
        public OBDELIXRegionState DefaultRegionState
        {
            get { return defaultRegionState; }
            set
            {
                if (defaultRegionState != value)
                {
                    // Hidden is first turned into Minimized when hidden is disallowed. A Minimized
                    // value, whether set directly or produced that way, then forces
                    // AlwaysShowHeader on through its setter. For example, with
                    // IsHiddenStateAllowed false, setting Hidden ends as Minimized with the header
                    // on.
                    defaultRegionState = value;
                    if (!isHiddenStateAllowed && defaultRegionState == OBDELIXRegionState.Hidden)
                        defaultRegionState = OBDELIXRegionState.Minimized;
                    if (defaultRegionState == OBDELIXRegionState.Minimized)
                        AlwaysShowHeader = true;
                }
            }
        }

        /// <summary>
        /// Returns or sets a string value that can be used to store data associated with the OBDELIXPowerPointTaskPanesCollectionItem.
        /// </summary>
        [
        Browsable(true),
        DefaultValue(""),
        Description("Returns or sets a string value that can be used to store data associated with the OBDELIXPowerPointTaskPanesCollectionItem.")
        ]
        public string Tag
        {
            get { return tag; }
            set { tag = value; }
        }

        /// <summary>
        /// Returns or sets a Boolean value specifying the display of the pane created by the current OBDELIXPowerPointTaskPanesCollectionItem when the region is reduced to the size of the form caption (i.e. when it is in the minimized state) and the user clicks on the form caption. If the value is true, the region will be restored to the normal state. If the value is false, the form will pop-up overlaying the adjoining part of the PowerPoint window, in which the form is embedded.
        /// </summary>
        [
        Browsable(true),
        DefaultValue(false),
        Description("Returns or sets a Boolean value specifying the display of the pane created by the current OBDELIXPowerPointTaskPanesCollectionItem when the region is reduced to the size of the form caption (i.e. when it is in the minimized state) and the user clicks on the form caption. If the value is true, the region will be restored to the normal state. If the value is false, the form will pop-up overlaying the adjoining part of the PowerPoint window, in which the form is embedded.")
        ]
        public bool RestoreFromMinimizedState
        {
            get { return restoreFromMinimizedState; }
            set
            {
                if (restoreFromMinimizedState != value)
                {
                    Log.AddMessage("SetExpandFromMinimizedState");
                    restoreFromMinimizedState = value;
                }
            }
        }

        /// <summary>
        /// Returns or sets a Boolean value specifying if the user can drag-and-drop forms created by the current OBDELIXPowerPointTaskPanesCollectionItem to the regions specified by the AllowedDropRegions property of the same OBDELIXPowerPointTaskPanesCollectionItem.
        /// </summary>
        [
        Browsable(true),
        DefaultValue(false),
        SupportedInVisualDesigner,
        Description("Returns or sets a Boolean value specifying if the user can drag-and-drop forms created by the current OBDELIXPowerPointTaskPanesCollectionItem to the regions specified by the AllowedDropRegions property of the same OBDELIXPowerPointTaskPanesCollectionItem.")
        ]
        public bool IsDragDropAllowed
        {
            get { return isDragDropAllowed; }
            set
            {
                // There is no change check. Turning it on writes alwaysShowHeader directly and
                // adds the current Position to the allowed drop set; turning it off resets
                // neither.
                isDragDropAllowed = value;
                if (isDragDropAllowed)
                {
                    alwaysShowHeader = true;
                    AddCurrentPositionToAllowedDropPositions();
                }
            }
        }
        /// <summary>
        /// If set to true, the color of the current Office theme is used to paint the background of OBDELIXPowerPointTaskPane. Otherwise, the color set at design-time is used.
        /// </summary>
        [
        Browsable(true),
        DefaultValue(false),
        Description("If set to true, the color of the current Office theme is used to paint the background of OBDELIXPowerPointTaskPane. Otherwise, the color set at design-time is used.")
        ]
        public bool UseOfficeThemeForBackground
        {
            get { return useOfficeThemeForBackground; }
            set
            {
                if (useOfficeThemeForBackground != value)
                {
                    useOfficeThemeForBackground = value;
                    // In design mode there is no instance cache to update.
                    if (DesignMode)
                        return;
                    // At runtime every non-null cached pane is repainted: with the theme colour
                    // from GetBackColor when turned on, and with its stored oldBackColor when
                    // turned off.
                    foreach (OBDELIXPowerPointTaskPane cp in taskPaneInstances)
                    {
                        if (cp != null)
                        {
                            if (useOfficeThemeForBackground)
                                cp.BackColor = cp.GetBackColor();
                            else
                                cp.BackColor = cp.oldBackColor;
                        }
                    }
                }
            }
        }

        internal void AddCurrentPositionToAllowedDropPositions()
        {
            if (IsDragDropAllowed)
            {
                // The OR keeps flags already in the set: when the set holds one flag and Position
                // converts to another, both flags remain afterwards.
                allowedDropPositions |= OBDELIXPowerPointTaskPanesManager.ConvertPositionToAllowedDropPosition(this.Position);
            }
        }

        /// <summary>
        /// Returns or sets a value (or a combination of values) of the OBDELIXPowerPointAllowedDropPositions type, specifying the regions to which and from which the user can drag-and-drop the forms created by the current OBDELIXPowerPointTaskPanesCollectionItem.
        /// </summary>
        [
        Browsable(true),
        DefaultValue(OBDELIXPowerPointAllowedDropPositions.Unknown),
        TypeConverterAttribute("ObroVik.PP.Design.OBDELIXPowerPointAllowedDropPositionsConvertor, ObroVik.PP.2005.Design"),
        Editor("ObroVik.PP.Design.OBDELIXPowerPointAllowedDropPositionsEditor, ObroVik.PP.2005.Design", typeof(UITypeEditor)),
        Description("Returns or sets a value (or a combination of values) of the OBDELIXPowerPointAllowedDropPositions type, specifying the regions to which and from which the user can drag-and-drop the forms created by the current OBDELIXPowerPointTaskPanesCollectionItem.")
        ]
        public OBDELIXPowerPointAllowedDropPositions AllowedDropPositions
        {
            get { return allowedDropPositions; }
            set
            {
                if (allowedDropPositions != value)
                {
                    Log.AddMessage("OBDELIXPowerPointTaskPaneCollectionItem.SetAllowedDropRegions");
                    allowedDropPositions = value;
                    // Runs after the assignment, so with drag-and-drop on, setting Unknown still
                    // leaves the current position's flag in the set.
                    AddCurrentPositionToAllowedDropPositions();
                }
            }
        }

        /// <summary>
        /// Determines whether to show a frame arround the region or not to show.
        /// </summary>
        [
        Browsable(true),
        DefaultValue(OBDELIXRegionBorderStyle.FixedSingle),
        Description("Determines whether to show a frame arround the region or not to show.")
        ]
        public OBDELIXRegionBorderStyle RegionBorder
        {
            get { return _regionBorder; }
            set { _regionBorder = value; }
        }

        /// <summary>
        /// Opens or creates a subkey named after the type and the item's index in its collection,
        /// for example "OBDELIXPowerPointTaskPanesCollectionItem0" for the first item. Moving an
        /// item to another index therefore changes which stored position it reads. The key needs a
        /// non-null Collection, and the result is null when the manager has no local root key.
        /// </summary>
        internal RegistryKey ItemRegistryKey()
        {
            RegistryKey RootRegistryKey = FormsManager.ObdelixLocalRegistryKey();
            if (RootRegistryKey != null)
                return RootRegistryKey.CreateSubKey(this.GetType().Name + Collection.IndexOf(this).ToString());
            else
                return null;
        }

        internal void LoadPositionFromRegistry()
        {
            // Only items with drag-and-drop allowed read a stored position; the others keep their
            // designed Position.
            if (IsDragDropAllowed)
            {
                RegistryKey ItemRegistryKey = this.ItemRegistryKey();
                if (ItemRegistryKey != null)
                    try
                    {
                        // When no value is stored, the current Position is the fallback. The
                        // assignment goes through the Position setter, so a different stored value
                        // re-shows the visible forms.
                        Position = (OBDELIXPowerPointTaskPanePosition)ItemRegistryKey.GetValue("Position", (int)Position);
                    }
                    finally
                    {
                        if (ItemRegistryKey != null)
                            ItemRegistryKey.Close();
                    }						
            }
        }

        internal void SavePositionToRegistry()
        {
            if (IsDragDropAllowed)
            {
                RegistryKey ItemRegistryKey = this.ItemRegistryKey();
                if (ItemRegistryKey != null)
                    try
                    {
                        // Stored as the integer value of the enum, which is the form
                        // LoadPositionFromRegistry casts back.
                        ItemRegistryKey.SetValue("Position", (int)Position);
                    }
                    finally
                    {
                        if (ItemRegistryKey != null)
                            ItemRegistryKey.Close();
                    }						
            }
        }

        internal string AssemblyTaskPaneClassName
        {
            get
            {
                // Returns "unknown" whenever the chain from item to collection to owner to calling
                // assembly has a null link.
                if (this.Collection == null) return "unknown";
                if (this.Collection.Owner == null) return "unknown";
                if (this.Collection.Owner.CallingAssembly == null) return "unknown";
                // A dot after the first character marks a qualified name: "NS.MyPane" is used as
                // is, while "MyPane" and ".MyPane" both get the calling assembly's name and a dot
                // in front.
                if (this.TaskPaneClassName.IndexOf(".") > 0) return this.TaskPaneClassName;
                else return this.Collection.Owner.CallingAssembly.GetName().Name + "." + this.TaskPaneClassName;
            }
        }

        internal void SetAppWindowProperty(PowerPointContextArgs ContextArguments, ref AppWindowProperty appWindowProperty)
        {
            ObdelixItemType ItemType = FormsManager.GetObdelixItemType(this);
            // Only item types greater than zero fill the structure; otherwise appWindowProperty is
            // left as the caller passed it.
            if (ItemType > 0)
            {
                appWindowProperty.HostHandle = ContextArguments.HostHandle;
                appWindowProperty.ItemType = (int)ItemType;
                // The window handle is derived from the PowerPoint version, the item type and the
                // host handle together.
                appWindowProperty.WindowHandle = Utils.GetAppWindowHandle((int)this.FormsManager.PowerPointVersion, ItemType, ContextArguments.HostHandle);
                appWindowProperty.Offset = 0;
                appWindowProperty.Layout = (int)FormsManager.GetObdelixLayout(this, (ObdelixItemType)appWindowProperty.ItemType);
                appWindowProperty.ContainerType = 0;
                appWindowProperty.HostVersion = (int)FormsManager.PowerPointVersion;
                appWindowProperty.Splitter = (int)this.Splitter;
                appWindowProperty.AlwaysShowHeader = this.AlwaysShowHeader;
                appWindowProperty.CloseButton = this.CloseButton;
                appWindowProperty.SplitterButton = this.IsHiddenStateAllowed;
                // Converted between the two border enums by numeric value.
                appWindowProperty.RegionBorder = (OBDELIXInternalRegionBorderStyle)RegionBorder;
            }
        }

        /// <summary>
        /// Removes every non-null cached instance. The i-- cancels the i++ after a removal, so the
        /// element that shifted into slot i is checked next. For example, [A, null, B] becomes
        /// [null]: A is removed at 0, null is skipped, and B is removed at 1. An exception ends the
        /// loop and goes to ProcessError.
        /// </summary>
        internal void DeleteAllForms()
        {
            try
            {
                int i = 0;
                while (i < this.taskPaneInstances.Count)
                {
                    if (this.taskPaneInstances[i] != null)
                    {
                        this.taskPaneInstances.RemoveAt(i);
                        i--;
                    }
                    i++;
                }
            }
            catch (Exception e)
            {
                ExceptionManager.ProcessError(e, this, this.GetType().Name + "." + MethodInfo.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Uses the same index walk, but removes only the panes whose host window is not visible.
        /// </summary>
        internal void DeleteFormsForNotVisibleHostHandle()
        {
            try
            {
                int i = 0;
                while (i < this.taskPaneInstances.Count)
                {
                    if (this.taskPaneInstances[i] != null && !WindowsAPI.IsWindowVisible(this.taskPaneInstances[i].HostHandle))
                    {
                        this.taskPaneInstances.RemoveAt(i);
                        i--;
                    }
                    i++;
                }
            }
            catch (Exception e)
            {
                ExceptionManager.ProcessError(e, this, this.GetType().Name + "." + MethodInfo.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Returns the first cached pane whose HostHandle equals the given handle, or null when
        /// none does.
        /// </summary>
        internal OBDELIXPowerPointTaskPane FindForm(IntPtr HostHandle)
        {
            foreach (OBDELIXPowerPointTaskPane ctp in TaskPaneInstances)
            {
                if (ctp.HostHandle == HostHandle)
                {
                    return ctp;
                }
            }
            return null;
        }
        internal OBDELIXPowerPointTaskPane CreateTaskPane()
        {
			// Without a calling assembly there is nowhere to look the pane class up, so no pane is
			// created.
			if (FormsManager.CallingAssembly == null)
				return null;

			object curTaskPaneClass = null;
			// Assembly.CreateInstance uses the type's public parameterless constructor and returns
			// null when the name is not found in that assembly.
			curTaskPaneClass = FormsManager.CallingAssembly.CreateInstance(this.AssemblyTaskPaneClassName);

			if (curTaskPaneClass == null)
				return null;

			if (curTaskPaneClass is OBDELIXPowerPointTaskPane)
			{
				// The pane is added to the cache before Initialize and UpdateColor run, so it is
				// already counted there while it is being set up.
				taskPaneInstances.Add((OBDELIXPowerPointTaskPane)curTaskPaneClass);
				((OBDELIXPowerPointTaskPane)curTaskPaneClass).Initialize(FormsManager, this);
				((OBDELIXForm)curTaskPaneClass).UpdateColor((int)this.FormsManager.PowerPointVersion);
				return curTaskPaneClass as OBDELIXPowerPointTaskPane;
			}
			else
			{
				// A type that exists but is not a task pane raises an error instead of giving a
				// null result.
				throw new Exception("The form is not OBDELIXPowerPointTaskPane.");
			}
        }

        /// <summary>
        /// Null while the item is in no collection; members that dereference it, such as
        /// PowerPointVersion, need the item to be inserted into an owned collection first.
        /// </summary>
        internal OBDELIXPowerPointTaskPanesManager FormsManager
        {
            get 
            {
                if (Collection == null)
                {
                    return null;
                }
                else
                    return Collection.Owner;
            }
        }

        internal int PowerPointVersion { get { return (int)FormsManager.PowerPointVersion; } }
        /// <summary>
        /// Each Hide method walks the cache by index and calls ObdelixPPHide(true) on the matching
        /// non-null panes without removing them; this one hides every visible pane.
        /// </summary>
        internal void HideAllForms()
        {
            for (int i = 0; i < TaskPaneInstances.Count; i++)
            {
                if (TaskPaneInstances[i] != null)
                {
                    if (TaskPaneInstances[i].Visible)
                    {
                        TaskPaneInstances[i].ObdelixPPHide(true);
                    }
                }
            }
        }

        /// <summary>
        /// Hides the visible panes that are not active, leaving the active one shown; the
        /// non-short-circuit &amp; gives the same result as &amp;&amp; for these two booleans.
        /// </summary>
        internal void HideAllNotActiveForms()
        {
            for (int i = 0; i < TaskPaneInstances.Count; i++)
            {
                if (TaskPaneInstances[i] != null)
                {
                    if (TaskPaneInstances[i].Visible & !TaskPaneInstances[i].Active)
                    {
                        TaskPaneInstances[i].ObdelixPPHide(true);
                    }

                }
            }
        }

        /// <summary>
        /// Hides panes whose host window is not visible but keeps them cached, unlike
        /// DeleteFormsForNotVisibleHostHandle, which removes them.
        /// </summary>
        internal void HideFormsForNotVisibleHostHandle()
        {
            for (int i = 0; i < TaskPaneInstances.Count; i++)
            {
                if (TaskPaneInstances[i] != null)
                {
                    if (!WindowsAPI.IsWindowVisible(TaskPaneInstances[i].HostHandle))
                    {
                        TaskPaneInstances[i].ObdelixPPHide(true);
                    }
                }
            }
        }

        /// <summary>
        /// Hides every cached pane attached to the given host, whether it is visible or not.
        /// </summary>
        internal void HideFormsByHostHandle(IntPtr HostHandle)
        {
            for (int i = 0; i < TaskPaneInstances.Count; i++)
            {
                if (TaskPaneInstances[i] != null)
                {
                    if (TaskPaneInstances[i].HostHandle == HostHandle)
                    {
                        TaskPaneInstances[i].ObdelixPPHide(true);
                    }
                }
            }
        }

        /// <summary>
        /// Each visible form that is not LockVisible is hidden and passed to the manager's TryShow;
        /// the Position setter calls this after a change so that shown forms are shown again. Forms
        /// that are hidden or locked are left alone.
        /// </summary>
        private void FormsHideShow()
        {
            try
            {
                foreach (OBDELIXPowerPointTaskPane form in this.TaskPaneInstances)
                {
                    if (form != null)
                    {
                        if (form.Visible)
                        {
                            if (!form.LockVisible)
                            {
                                form.ObdelixPPHide(true);
                                FormsManager.TryShow(form);
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                ExceptionManager.ProcessError(e, this, this.GetType().Name + "." + MethodInfo.GetCurrentMethod().Name);
            }
        }

    }//OBDELIXPowerPointTaskPanesCollectionItem
}
