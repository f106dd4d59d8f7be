using System;
using System.Collections;
using System.Runtime.InteropServices;

namespace ObroVik.XL {
	/// <summary>
	/// The items of an OBDELIXExcelTaskPanesManager.
	/// </summary>
	[ComVisible(false)]
	public sealed class OBDELIXExcelTaskPanesCollection : CollectionBase {
		private OBDELIXExcelTaskPanesManager owner;

		internal OBDELIXExcelTaskPanesCollection(OBDELIXExcelTaskPanesManager owner) {
			this.owner = owner;
		}

		public OBDELIXExcelTaskPanesManager Owner {
			get { return owner; }
		}

		public OBDELIXExcelTaskPanesCollectionItem this[int index] {
			get { return (OBDELIXExcelTaskPanesCollectionItem)List[index]; }
		}

		/// <summary>
		/// A duplicate is ignored and the item returned.
		/// </summary>
		public OBDELIXExcelTaskPanesCollectionItem Add(OBDELIXExcelTaskPanesCollectionItem item) {
			if (!List.Contains(item)) List.Add(item);
			return item;
		}

		/// <summary>
		/// The item's panes are deleted before it leaves the list.
		/// </summary>
		public void Remove(OBDELIXExcelTaskPanesCollectionItem item) {
			if (!List.Contains(item)) return;
			item.DeleteAllForms();
			List.Remove(item);
		}

		protected override void OnInsertComplete(int index, object value) {
			base.OnInsertComplete(index, value);
			((OBDELIXExcelTaskPanesCollectionItem)value).SetCollection(this);
		}

		/// <summary>
		/// Disposes the items, which deletes their panes.
		/// </summary>
		internal void Dispose() {
			while (List.Count > 0) {
				OBDELIXExcelTaskPanesCollectionItem item = this[0];
				Remove(item);
				item.Dispose();
			}
			owner = null;
		}
	}
}
