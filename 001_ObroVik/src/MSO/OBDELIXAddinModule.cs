using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Text;
using System.Xml;
using Extensibility;
using Microsoft.Office.Core;
using Microsoft.Win32;

namespace ObroVik.MSO
{
	/// <summary>
	/// The events of the add-in module, as the task-pane managers join them through ConnectionPointConnector.
	/// </summary>
	[ComVisible(true)]
	[Guid("441D6D15-71C6-43f7-89AF-B56EA1516DAE")]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface IOBDELIXAddinModuleEvents
	{
		void AddinInitialize(object sender, EventArgs e);
		void AddinStartupComplete(object sender, EventArgs e);
		void AddinBeginShutdown(object sender, EventArgs e);
		void AddinFinalize(object sender, EventArgs e);
	}

	/// <summary>
	/// A component of the module's container that joins the host while the module is connected.
	/// </summary>
	internal interface IOBDELIXHostComponent
	{
		void Connect(OBDELIXAddinModule module);
		void Disconnect();
	}

	/// <summary>
	/// The base of a COM add-in for Office: the host calls it through IDTExtensibility2 and asks it for its ribbon
	/// through IRibbonExtensibility; it joins the components of its container (ribbon, command bars, application
	/// events) to the host and raises its own events at each stage.
	/// </summary>
	[ComVisible(true)]
	[ComSourceInterfaces(typeof(IOBDELIXAddinModuleEvents))]
	public class OBDELIXAddinModule : Component, IDTExtensibility2, IRibbonExtensibility
	{
		private static OBDELIXAddinModule currentInstance;
		private IRibbonUI ribbonUI;

		public OBDELIXAddinModule()
		{
		}

		public string AddinName { get; set; }
		public OBDELIXOfficeHostApp SupportedApps { get; set; }
		public bool RegisterForAllUsers { get; set; }
		/// <summary>The host's Application object while the add-in is connected.</summary>
		[Browsable(false)]
		public object HostApplication { get; private set; }
		[Browsable(false)]
		public OBDELIXOfficeHostApp HostType { get; private set; }
		/// <summary>The module the host has connected.</summary>
		public static OBDELIXAddinModule CurrentInstance { get { return currentInstance; } }
		internal IRibbonUI RibbonUI { get { return ribbonUI; } }

		public event EventHandler AddinInitialize;
		public event EventHandler AddinStartupComplete;
		public event EventHandler AddinBeginShutdown;
		public event EventHandler AddinFinalize;

		/// <summary>The container that holds the module's components; derived modules return theirs.</summary>
		public virtual IContainer GetContainer()
		{
			return null;
		}

		/// <summary>Removes the module's command bars from the host.</summary>
		public virtual void UninstallControls()
		{
			foreach (IComponent c in Components()) {
				OBDELIXCommandBar bar = c as OBDELIXCommandBar;
				if (bar != null) bar.Remove();
			}
		}

		private IComponent[] Components()
		{
			IContainer container = GetContainer();
			if (container == null) return new IComponent[0];
			IComponent[] list = new IComponent[container.Components.Count];
			container.Components.CopyTo(list, 0);
			return list;
		}

		private void Raise(EventHandler handler)
		{
			if (handler != null) handler(this, EventArgs.Empty);
		}

		/// <summary>The key name of each Office application, from the flag names (ohaWord gives Word).</summary>
		private static string AppKeyName(OBDELIXOfficeHostApp app)
		{
			return app.ToString().Substring(3);
		}

		private static string AddinKeyPath(OBDELIXOfficeHostApp app, Type t)
		{
			return @"Software\Microsoft\Office\" + AppKeyName(app) + @"\Addins\" + Marshal.GenerateProgIdForType(t);
		}

		private static OBDELIXOfficeHostApp HostTypeOf(object application)
		{
			if (application is Microsoft.Office.Interop.Word._Application) return OBDELIXOfficeHostApp.ohaWord;
			if (application is Microsoft.Office.Interop.Excel._Application) return OBDELIXOfficeHostApp.ohaExcel;
			if (application is Microsoft.Office.Interop.PowerPoint._Application) return OBDELIXOfficeHostApp.ohaPowerPoint;
			throw new ArgumentException("Unsupported host application " + application);
		}

		internal RegistryKey GetRegistryKey()
		{
			return Registry.CurrentUser.CreateSubKey(AddinKeyPath(HostType, GetType()));
		}

		/// <summary>Registers the add-in with each supported application: FriendlyName and LoadBehavior 3.</summary>
		public static void OBDELIXRegister(Type t)
		{
			OBDELIXAddinModule module = (OBDELIXAddinModule)Activator.CreateInstance(t);
			try {
				foreach (OBDELIXOfficeHostApp app in Enum.GetValues(typeof(OBDELIXOfficeHostApp))) {
					if ((int)app == 0 || (module.SupportedApps & app) != app) continue;
					using (RegistryKey key = Registry.CurrentUser.CreateSubKey(AddinKeyPath(app, t))) {
						key.SetValue("FriendlyName", module.AddinName ?? t.FullName);
						key.SetValue("LoadBehavior", 3, RegistryValueKind.DWord);
					}
				}
			}
			finally {
				module.Dispose();
			}
		}

		/// <summary>Removes the add-in's key from each application.</summary>
		public static void OBDELIXUnregister(Type t)
		{
			foreach (OBDELIXOfficeHostApp app in Enum.GetValues(typeof(OBDELIXOfficeHostApp))) {
				if ((int)app == 0) continue;
				Registry.CurrentUser.DeleteSubKeyTree(AddinKeyPath(app, t), false);
			}
		}

		public void OnConnection(object Application, ext_ConnectMode ConnectMode, object AddInInst, ref Array custom)
		{
			HostApplication = Application;
			HostType = HostTypeOf(Application);
			currentInstance = this;
			foreach (IComponent c in Components()) {
				IOBDELIXHostComponent hc = c as IOBDELIXHostComponent;
				if (hc != null) hc.Connect(this);
			}
			Raise(AddinInitialize);
		}

		public void OnAddInsUpdate(ref Array custom)
		{
		}

		public void OnStartupComplete(ref Array custom)
		{
			foreach (IComponent c in Components()) {
				OBDELIXCommandBar bar = c as OBDELIXCommandBar;
				if (bar != null) bar.Create();
			}
			Raise(AddinStartupComplete);
		}

		public void OnBeginShutdown(ref Array custom)
		{
			Raise(AddinBeginShutdown);
			foreach (IComponent c in Components()) {
				OBDELIXCommandBar bar = c as OBDELIXCommandBar;
				if (bar != null && bar.Temporary) bar.Remove();
			}
		}

		public void OnDisconnection(ext_DisconnectMode RemoveMode, ref Array custom)
		{
			Raise(AddinFinalize);
			foreach (IComponent c in Components()) {
				IOBDELIXHostComponent hc = c as IOBDELIXHostComponent;
				if (hc != null) hc.Disconnect();
			}
			IContainer container = GetContainer();
			if (container != null) container.Dispose();
			ribbonUI = null;
			HostApplication = null;
			if (currentInstance == this) currentInstance = null;
		}

		/// <summary>
		/// The customUI XML of the module's ribbon tabs and their controls shown on the host's ribbon; the callbacks
		/// are the OBDELIXRibbon_ methods below.
		/// </summary>
		public string GetCustomUI(string RibbonID)
		{
			StringBuilder sb = new StringBuilder();
			using (XmlWriter w = XmlWriter.Create(sb, new XmlWriterSettings { OmitXmlDeclaration = true })) {
				const string ns = "http://schemas.microsoft.com/office/2009/07/customui";
				w.WriteStartElement("customUI", ns);
				w.WriteAttributeString("onLoad", "OBDELIXRibbon_OnLoad");
				w.WriteStartElement("ribbon", ns);
				w.WriteStartElement("tabs", ns);
				foreach (IComponent c in Components()) {
					OBDELIXRibbonTab tab = c as OBDELIXRibbonTab;
					if (tab != null && (tab.Ribbons & HostRibbon) != 0) tab.WriteXml(w, ns, HostRibbon);
				}
				w.WriteEndElement();
				w.WriteEndElement();
				w.WriteEndElement();
			}
			return sb.ToString();
		}

		private OBDELIXRibbons HostRibbon {
			get {
				switch (HostType) {
					case OBDELIXOfficeHostApp.ohaWord: return OBDELIXRibbons.WordDocument;
					case OBDELIXOfficeHostApp.ohaExcel: return OBDELIXRibbons.ExcelWorkbook;
					default: return OBDELIXRibbons.PowerPointPresentation;
				}
			}
		}

		private OBDELIXRibbonControlBase FindRibbonControl(string id)
		{
			foreach (IComponent c in Components()) {
				OBDELIXRibbonControlBase rc = c as OBDELIXRibbonControlBase;
				if (rc != null && rc.Id == id) return rc;
			}
			return null;
		}

		public void OBDELIXRibbon_OnLoad(IRibbonUI ribbon)
		{
			ribbonUI = ribbon;
		}

		public void OBDELIXRibbon_OnAction(Microsoft.Office.Core.IRibbonControl control)
		{
			OBDELIXRibbonButton button = FindRibbonControl(control.Id) as OBDELIXRibbonButton;
			if (button != null) button.DoClick(control, false);
		}

		public bool OBDELIXRibbon_GetEnabled(Microsoft.Office.Core.IRibbonControl control)
		{
			OBDELIXRibbonButton button = FindRibbonControl(control.Id) as OBDELIXRibbonButton;
			return button == null || button.Enabled;
		}

		public bool OBDELIXRibbon_GetVisible(Microsoft.Office.Core.IRibbonControl control)
		{
			OBDELIXRibbonButton button = FindRibbonControl(control.Id) as OBDELIXRibbonButton;
			return button == null || button.Visible;
		}

		public string OBDELIXRibbon_GetLabel(Microsoft.Office.Core.IRibbonControl control)
		{
			OBDELIXRibbonControlBase rc = FindRibbonControl(control.Id);
			return rc == null ? "" : rc.Caption;
		}
	}
}
