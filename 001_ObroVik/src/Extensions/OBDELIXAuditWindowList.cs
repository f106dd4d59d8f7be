/*
 * Holds the audit windows of one host and broadcasts handle and visibility updates to every entry;
 * each entry decides by handle or class path whether an update concerns it.
 */
using System;
using System.Windows.Forms;
using System.Collections;
using ObroVik.MSO;
using ObroVik.OL;
using ObroVik.XP;

namespace ObroVik.Extensions
{
	/// <summary>
	///  OBDELIXAuditWindowList - audit window list
	/// </summary>	
	internal class OBDELIXAuditWindowList : ArrayList
	{
		public OBDELIXAuditWindowList()
		{
		}
		public void Dispose()
		{
			ClearItems();
		}
		public int AddItem(IntPtr AuditHostHandle, ObdelixItemType ItemType, string ClassPath)
		{
			return Add(new OBDELIXAuditWindow(AuditHostHandle, ItemType, ClassPath));
		}
		public void RemoveItem(OBDELIXAuditWindow auditWindow)
		{
			if (auditWindow != null)
			{
				Remove(auditWindow);
				auditWindow.Dispose();
				auditWindow = null;
			}
		}
	
		public void ClearItems()
		{
			// Entries are disposed, which releases their owner chains, before the list is emptied.
			foreach(OBDELIXAuditWindow aw in this)
			{
				if (aw != null)
					aw.Dispose();
			}
			Clear();
		}
		public void UpdateVisible(IntPtr handle, bool visible)
		{
			foreach(OBDELIXAuditWindow aw in this)
			{
				if (aw != null)
					aw.UpdateVisible(handle, visible);
			}
		}

		/// <summary>
		/// Returns the handle of the first entry of the given type, or zero when none matches or
		/// that entry has no handle yet.
		/// </summary>
		public IntPtr GetHandleOfItem(ObdelixItemType ItemType)
		{
			IntPtr result = IntPtr.Zero;
			foreach (OBDELIXAuditWindow aw in this)
			{
				if(aw != null)
					if (aw.ObdelixItem == ItemType)
					{
						result = aw.Handle;
						break;
					}
			}
			return result;
		}
		public void UpdateHandle(IntPtr handle)
		{
			foreach (OBDELIXAuditWindow aw in this)
			{
				if (aw != null)
					aw.UpdateHandle(handle);
			}
		}
	}
}
