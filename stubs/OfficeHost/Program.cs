// Stand-in for what Office and regasm do for a COM add-in, and no more:
//   OfficeHost word|excel|powerpoint [file]   starts the application (stubs/Office), loads the add-ins registered
//       for it (HKCU\Software\Microsoft\Office\<App>\Addins\<ProgId>, LoadBehavior 3; the class from
//       HKCR\<ProgId>\CLSID and HKCR\CLSID\{guid}\InprocServer32), connects them, builds their ribbon, opens the file
//       and runs until the window closes, then shuts the add-ins down.
//   OfficeHost /regserver <assembly> | /unregserver <assembly>   regasm's part (ProgId and CLSID keys, CodeBase, then
//       the class's [ComRegisterFunction] / [ComUnregisterFunction]).
//   OfficeHost /setting <App> <ProgId> <name>=<value>   writes a value under the add-in's key, as a user would with
//       Windows' registry editor.
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Extensibility;
using Microsoft.Office.Core;
using Microsoft.Win32;

namespace OfficeHost
{
	public static class Program
	{
		static readonly Dictionary<OfficeApplication, List<object>> loaded = new Dictionary<OfficeApplication, List<object>>();
		static readonly List<string> addinFolders = new List<string>();

		/// <summary>
		/// An add-in's own references are found in its folder whatever version they ask for, as the runtime does for a
		/// COM add-in it loads by CodeBase (the add-in's binding redirects do not reach the host's process).
		/// </summary>
		static Program()
		{
			AppDomain.CurrentDomain.AssemblyResolve += (s, e) => {
				string file = new AssemblyName(e.Name).Name + ".dll";
				foreach (string folder in addinFolders.ToArray()) {
					if (File.Exists(Path.Combine(folder, file))) return Assembly.LoadFrom(Path.Combine(folder, file));
				}
				return null;
			};
		}

		static Assembly LoadAddinAssembly(string path)
		{
			string folder = Path.GetDirectoryName(Path.GetFullPath(path));
			if (!addinFolders.Contains(folder)) addinFolders.Add(folder);
			return Assembly.LoadFrom(Path.GetFullPath(path));
		}

		[STAThread]
		public static int Main(string[] args)
		{
			try {
				if (args.Length == 2 && args[0].Equals("/regserver", StringComparison.OrdinalIgnoreCase)) {
					RegisterAssembly(args[1]);
					return 0;
				}
				if (args.Length == 2 && args[0].Equals("/unregserver", StringComparison.OrdinalIgnoreCase)) {
					UnregisterAssembly(args[1]);
					return 0;
				}
				if (args.Length == 4 && args[0].Equals("/setting", StringComparison.OrdinalIgnoreCase) && args[3].Contains("=")) {
					int eq = args[3].IndexOf('=');
					WriteSetting(args[1], args[2], args[3].Substring(0, eq), args[3].Substring(eq + 1));
					return 0;
				}
				if (args.Length >= 1 && args.Length <= 2 && !args[0].StartsWith("/")) {
					System.Windows.Forms.Application.EnableVisualStyles();
					OfficeApplication app = Start(args[0], args.Length == 2 ? args[1] : null);
					System.Windows.Forms.Application.Run(app.MainWindow);
					return 0;
				}
			}
			catch (Exception e) {
				Console.Error.WriteLine(e.Message);
				return 1;
			}
			Console.Error.WriteLine("usage: OfficeHost word|excel|powerpoint [file]\n       OfficeHost /regserver <assembly>\n       OfficeHost /unregserver <assembly>\n       OfficeHost /setting <App> <ProgId> <name>=<value>");
			return 2;
		}

		/// <summary>The application's key name under HKCU\Software\Microsoft\Office: Word, Excel or PowerPoint.</summary>
		public static string AppKeyName(string app)
		{
			switch (app.ToLowerInvariant()) {
				case "word": return "Word";
				case "excel": return "Excel";
				case "powerpoint": return "PowerPoint";
				default: throw new ArgumentException("Unknown application " + app + " (word, excel or powerpoint).");
			}
		}

		public static OfficeApplication CreateApplication(string app)
		{
			switch (AppKeyName(app)) {
				case "Word": return new Microsoft.Office.Interop.Word.Application();
				case "Excel": return new Microsoft.Office.Interop.Excel.Application();
				default: return new Microsoft.Office.Interop.PowerPoint.Application();
			}
		}

		/// <summary>
		/// Starts the application as Office does: creates it, loads its registered add-ins, opens the file (in place of
		/// the new empty document), raises Startup and shows the window. The message loop is the caller's.
		/// </summary>
		public static OfficeApplication Start(string app, string file)
		{
			OfficeApplication application = CreateApplication(app);
			LoadAddins(application, AppKeyName(app));
			if (file != null) application.OpenInPlaceOfNew(file);
			application.MainWindow.FormClosing += (s, e) => UnloadAddins(application);
			application.Start();
			return application;
		}

		/// <summary>
		/// Loads the add-ins registered for the application with LoadBehavior 3: creates each, calls OnConnection and
		/// OnAddInsUpdate, builds its ribbon from IRibbonExtensibility.GetCustomUI, then calls OnStartupComplete.
		/// An add-in that fails to load is reported and left out, as Office does.
		/// </summary>
		public static List<object> LoadAddins(OfficeApplication app, string appKeyName)
		{
			List<object> addins = new List<object>();
			loaded[app] = addins;
			using (RegistryKey key = Registry.CurrentUser.OpenSubKey(@"Software\Microsoft\Office\" + appKeyName + @"\Addins")) {
				if (key == null) return addins;
				foreach (string progId in key.GetSubKeyNames()) {
					using (RegistryKey addinKey = key.OpenSubKey(progId)) {
						if (Convert.ToInt32(addinKey.GetValue("LoadBehavior", 0)) != 3) continue;
					}
					try {
						object addin = CreateObject(progId);
						Array custom = new object[0];
						((IDTExtensibility2)addin).OnConnection(app, ext_ConnectMode.ext_cm_Startup, addin, ref custom);
						addins.Add(addin);
					}
					catch (Exception e) {
						Console.Error.WriteLine("The add-in " + progId + " could not be loaded: " + (e.InnerException ?? e));
					}
				}
			}
			foreach (object addin in addins) {
				Array custom = new object[0];
				((IDTExtensibility2)addin).OnAddInsUpdate(ref custom);
			}
			foreach (object addin in addins) {
				IRibbonExtensibility ribbon = addin as IRibbonExtensibility;
				if (ribbon != null) app.LoadRibbon(addin, ribbon.GetCustomUI(RibbonId(app)));
			}
			foreach (object addin in addins) {
				Array custom = new object[0];
				((IDTExtensibility2)addin).OnStartupComplete(ref custom);
			}
			return addins;
		}

		static string RibbonId(OfficeApplication app)
		{
			if (app is Microsoft.Office.Interop.Word.Application) return "Microsoft.Word.Document";
			if (app is Microsoft.Office.Interop.Excel.Application) return "Microsoft.Excel.Workbook";
			return "Microsoft.PowerPoint.Presentation";
		}

		/// <summary>Quits as Office does: closes the window, which raises Quit, then calls OnBeginShutdown and OnDisconnection of each add-in.</summary>
		public static void Shutdown(OfficeApplication app)
		{
			if (app.MainWindow.Visible) app.MainWindow.Close();
			else UnloadAddins(app);
		}

		static void UnloadAddins(OfficeApplication app)
		{
			List<object> addins;
			if (!loaded.TryGetValue(app, out addins)) return;
			loaded.Remove(app);
			app.RaiseQuit();
			foreach (object addin in addins) {
				Array custom = new object[0];
				((IDTExtensibility2)addin).OnBeginShutdown(ref custom);
			}
			foreach (object addin in addins) {
				Array custom = new object[0];
				((IDTExtensibility2)addin).OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, ref custom);
			}
		}

		/// <summary>Creates the registered class of a ProgId (HKCR\ProgId\CLSID, then the CLSID's InprocServer32 CodeBase and Class).</summary>
		public static object CreateObject(string progId)
		{
			string clsid;
			using (RegistryKey k = Registry.ClassesRoot.OpenSubKey(progId + @"\CLSID")) {
				if (k == null) throw new COMException("Class " + progId + " is not registered.", unchecked((int)0x80040154));
				clsid = (string)k.GetValue("");
			}
			using (RegistryKey k = Registry.ClassesRoot.OpenSubKey(@"CLSID\" + clsid + @"\InprocServer32")) {
				if (k == null) throw new COMException("Class " + clsid + " is not registered.", unchecked((int)0x80040154));
				Assembly asm = LoadAddinAssembly(new Uri((string)k.GetValue("CodeBase")).LocalPath);
				Type t = asm.GetType((string)k.GetValue("Class"), true);
				return Activator.CreateInstance(t);
			}
		}

		/// <summary>The classes regasm registers: public, creatable, COM-visible classes with a ProgId.</summary>
		static IEnumerable<Type> ComClasses(Assembly asm)
		{
			foreach (Type t in asm.GetExportedTypes()) {
				if (!t.IsClass || t.IsAbstract || t.GetConstructor(Type.EmptyTypes) == null) continue;
				if (t.GetCustomAttributes(typeof(ProgIdAttribute), false).Length == 0) continue;
				if (!IsComVisible(t)) continue;
				yield return t;
			}
		}

		/// <summary>The class's [ComVisible], else the assembly's (visible when absent).</summary>
		static bool IsComVisible(Type t)
		{
			object[] a = t.GetCustomAttributes(typeof(ComVisibleAttribute), false);
			if (a.Length == 0) a = t.Assembly.GetCustomAttributes(typeof(ComVisibleAttribute), false);
			return a.Length == 0 || ((ComVisibleAttribute)a[0]).Value;
		}

		static void CallRegistrationFunctions(Type t, Type attribute)
		{
			for (Type c = t; c != null; c = c.BaseType) {
				foreach (MethodInfo m in c.GetMethods(BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly)) {
					if (m.GetCustomAttributes(attribute, false).Length > 0) m.Invoke(null, new object[] { t });
				}
			}
		}

		public static void RegisterAssembly(string path)
		{
			Assembly asm = LoadAddinAssembly(path);
			foreach (Type t in ComClasses(asm)) {
				string progId = Marshal.GenerateProgIdForType(t);
				string clsid = "{" + Marshal.GenerateGuidForType(t).ToString().ToUpperInvariant() + "}";
				using (RegistryKey k = Registry.ClassesRoot.CreateSubKey(progId)) {
					k.SetValue("", t.FullName);
					using (RegistryKey c = k.CreateSubKey("CLSID")) c.SetValue("", clsid);
				}
				using (RegistryKey k = Registry.ClassesRoot.CreateSubKey(@"CLSID\" + clsid)) {
					k.SetValue("", t.FullName);
					using (RegistryKey p = k.CreateSubKey("ProgId")) p.SetValue("", progId);
					using (RegistryKey s = k.CreateSubKey("InprocServer32")) {
						s.SetValue("", "mscoree.dll");
						s.SetValue("ThreadingModel", "Both");
						s.SetValue("Class", t.FullName);
						s.SetValue("Assembly", asm.FullName);
						s.SetValue("RuntimeVersion", asm.ImageRuntimeVersion);
						s.SetValue("CodeBase", new Uri(asm.Location).AbsoluteUri);
					}
				}
				CallRegistrationFunctions(t, typeof(ComRegisterFunctionAttribute));
			}
		}

		public static void UnregisterAssembly(string path)
		{
			Assembly asm = LoadAddinAssembly(path);
			foreach (Type t in ComClasses(asm)) {
				CallRegistrationFunctions(t, typeof(ComUnregisterFunctionAttribute));
				Registry.ClassesRoot.DeleteSubKeyTree(Marshal.GenerateProgIdForType(t), false);
				Registry.ClassesRoot.DeleteSubKeyTree(@"CLSID\{" + Marshal.GenerateGuidForType(t).ToString().ToUpperInvariant() + "}", false);
			}
		}

		/// <summary>Writes name=value under HKCU\Software\Microsoft\Office\&lt;App&gt;\Addins\&lt;ProgId&gt;.</summary>
		public static void WriteSetting(string app, string progId, string name, string value)
		{
			using (RegistryKey k = Registry.CurrentUser.CreateSubKey(@"Software\Microsoft\Office\" + AppKeyName(app) + @"\Addins\" + progId)) {
				k.SetValue(name, value);
			}
		}
	}
}
