using System;
using Microsoft.Win32;

namespace ObroVik.MSO
{
	/// <summary>
	/// Gives the task-pane managers what they need of the add-in module that owns them.
	/// </summary>
	internal sealed class AddinModuleWrapper : IDisposable
	{
		private object addinModule;

		internal AddinModuleWrapper(object addinModule)
		{
			this.addinModule = addinModule;
		}

		internal object AddinModuleObj { get { return addinModule; } }

		private OBDELIXAddinModule Module { get { return addinModule as OBDELIXAddinModule; } }

		/// <summary>True when the module's type or one of its base types has one of the names.</summary>
		internal bool CheckAddinModuleTypeCompatibility(string[] typeNames)
		{
			for (Type t = addinModule == null ? null : addinModule.GetType(); t != null; t = t.BaseType) {
				if (Array.IndexOf(typeNames, t.Name) >= 0) return true;
			}
			return false;
		}

		/// <summary>The host as a number: Excel 1, Word 2, PowerPoint 8; 0 before the module is connected.</summary>
		internal int HostType {
			get { return Module != null && Module.HostApplication != null ? (int)Module.HostType : 0; }
		}

		internal object HostApplication {
			get { return Module != null ? Module.HostApplication : null; }
		}

		/// <summary>The module's key under the host's Addins key; the caller closes it. Null when the module is not connected.</summary>
		internal static RegistryKey GetRegistryKey(object addinModule)
		{
			OBDELIXAddinModule module = addinModule as OBDELIXAddinModule;
			if (module == null || module.HostApplication == null) return null;
			return module.GetRegistryKey();
		}

		public void Dispose()
		{
			addinModule = null;
		}
	}
}
