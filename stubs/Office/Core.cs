// Stand-in for office.dll (Microsoft.Office.Core): MsoTriState, the ribbon interfaces and the running object
// table of Windows (GetActiveObject by ProgId), which here holds the stand-in applications of this process.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Core
{
	public enum MsoTriState
	{
		msoTrue = -1,
		msoFalse = 0
	}

	public interface IRibbonExtensibility
	{
		string GetCustomUI(string RibbonID);
	}

	public interface IRibbonUI
	{
		void Invalidate();
		void InvalidateControl(string ControlID);
	}

	public interface IRibbonControl
	{
		string Id { get; }
		object Context { get; }
		string Tag { get; }
	}

	/// <summary>
	/// The running object table: applications register under their ProgId, matched without regard to case.
	/// </summary>
	public static class RunningObjectTable
	{
		static readonly Dictionary<string, object> table = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

		public static void Register(string progId, object obj)
		{
			lock (table) table[progId] = obj;
		}

		public static void Revoke(string progId, object obj)
		{
			lock (table) {
				object o;
				if (table.TryGetValue(progId, out o) && o == obj) table.Remove(progId);
			}
		}

		/// <summary>Returns the running object, or throws as Marshal.GetActiveObject does (MK_E_UNAVAILABLE).</summary>
		public static object GetActiveObject(string progId)
		{
			lock (table) {
				object o;
				if (progId != null && table.TryGetValue(progId, out o)) return o;
			}
			throw new COMException("Operation unavailable (Exception from HRESULT: 0x800401E3 (MK_E_UNAVAILABLE))", unchecked((int)0x800401E3));
		}
	}
}
