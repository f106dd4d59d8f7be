using System;
using System.ComponentModel; 
using System.Collections; // CollectionBase
using System.Runtime.InteropServices;

namespace ObroVik.PP
{
	/// <summary>
	/// Stores instances of OBDELIXPowerPointTaskPanesCollectionItem.
	/// </summary>
	[
    ComVisible(false),
    TypeConverterAttribute("ObroVik.PP.Design.OBDELIXPowerPointTaskPanesCollectionConverter, ObroVik.PP.2005.Design"),
    Editor("ObroVik.PP.Design.OBDELIXPowerPointTaskPanesCollectionEditor, ObroVik.PP.2005.Design", typeof(System.Drawing.Design.UITypeEditor))
    ]
	public sealed class OBDELIXPowerPointTaskPanesCollection : CollectionBase
	{
		/// <summary>
		/// Without an owner, Clear only empties the list and does not dispose the items.
		/// </summary>
		internal OBDELIXPowerPointTaskPanesCollection()
		{
			this.owner = null;
		}

		internal OBDELIXPowerPointTaskPanesCollection(OBDELIXPowerPointTaskPanesManager owner)
		{
			this.owner = owner;
		}

		~OBDELIXPowerPointTaskPanesCollection()
		{	
			Dispose();
		}

		/// <summary>
		/// Releases all resources.
		/// </summary>
		public void Dispose()
		{
			if (!disposed)
			{
				// The flag is set first, so a second call or the finalizer does nothing.
				disposed = true;
				if (this.Count > 0)
					this.Clear();
				owner = null;
				GC.SuppressFinalize(this);
			}
		}

		/// <summary>
		/// Creates a copy of the OBDELIXPowerPointTaskPanesCollection.
		/// </summary>
		public OBDELIXPowerPointTaskPanesCollection Copy()
		{
			// Adding to the copy runs OnInsertComplete, so afterwards every item's Collection
			// points to the copy, not to this collection.
			OBDELIXPowerPointTaskPanesCollection c = new OBDELIXPowerPointTaskPanesCollection(this.owner);

			foreach (OBDELIXPowerPointTaskPanesCollectionItem item in this.List)
				c.Add(item);
			return c;
		}

		public void Clear()
		{
			// Each item is removed from this list before it is disposed, so Count falls even
			// when the item's Collection is a copy. In design mode the items are only dropped
			// from the list.
			if (Owner != null && !Owner.DesignModeInternal)
				while (List.Count > 0)
				{
					OBDELIXPowerPointTaskPanesCollectionItem item = this[0];
					Remove(item);
					item.Dispose();
				}
			base.Clear();
		}

		/// <summary>
		/// Returns the OBDELIXPowerPointTaskPanesManager instance which created the parent of the OBDELIXPowerPointTaskPanesCollection.
		/// </summary>
		public OBDELIXPowerPointTaskPanesManager Owner
		{
			get { return this.owner; }
		}

		/// <summary>
		/// Returns an element of the OBDELIXPowerPointTaskPanesCollection at the specified position.
		/// </summary>
		public OBDELIXPowerPointTaskPanesCollectionItem this[int index]
		{
			get { return ((OBDELIXPowerPointTaskPanesCollectionItem)List[index]); }
		}

		/// <summary>
		/// Adds an OBDELIXPowerPointTaskPanesCollectionItem to the OBDELIXPowerPointTaskPanesCollection.
		/// </summary>
		public OBDELIXPowerPointTaskPanesCollectionItem Add(OBDELIXPowerPointTaskPanesCollectionItem formsItem)
		{
			// A duplicate is not inserted again; the item already in the list is returned.
			if (List.Contains(formsItem))
				return formsItem;

            if (List.Add(formsItem) < 0)
                return null;

            return formsItem;
		}

		protected override void OnClear()
		{
			base.OnClear();
		}

		public void RemoveAt(int index)
		{
			// The forms are deleted while the entry is still in the list, because this[index]
			// reads it.
			this[index].DeleteAllForms();
			List.RemoveAt(index);
		}
	
		public int IndexOf(OBDELIXPowerPointTaskPanesCollectionItem formsItem)
		{
			return List.IndexOf(formsItem);
		}

		public bool Contains(OBDELIXPowerPointTaskPanesCollectionItem formsItem)
		{
			return List.Contains(formsItem);
		}

		protected override void OnInsertComplete(int index, object value)
		{
			base.OnInsertComplete (index, value);
			(value as OBDELIXPowerPointTaskPanesCollectionItem)?.SetCollection(this);
		}

		public void Remove(OBDELIXPowerPointTaskPanesCollectionItem formsItem)
		{
			// An item that is not in the list is ignored and its forms are kept.
			if (List.IndexOf(formsItem) == -1)
				return;

			formsItem.DeleteAllForms();
			List.Remove(formsItem);
		}
		private bool disposed = false;
		private OBDELIXPowerPointTaskPanesManager owner = null;

    }//OBDELIXPowerPointTaskPanesCollection
}
