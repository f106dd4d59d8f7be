using System;
using System.Runtime.InteropServices;
using System.Collections;
using System.ComponentModel;

namespace ObroVik.WD {
		
	#region OBDELIXWordTaskPanesCollection
	[TypeConverterAttribute("ObroVik.WD.Design.OBDELIXWordTaskPanesCollectionConverter, ObroVik.WD.2005.Design")]
	[EditorAttribute("ObroVik.WD.Design.OBDELIXWordTaskPanesCollectionEditor, ObroVik.WD.2005.Design", typeof(System.Drawing.Design.UITypeEditor))]
	[ComVisible(false)]
	public sealed class OBDELIXWordTaskPanesCollection : System.Collections.CollectionBase {
	    
	    private bool disposed = false;

        private OBDELIXWordTaskPanesManager owner = null;
		#region Constructors	
		/// <summary>
		/// Initializes a new instance of OBDELIXWordTaskPanesCollection.
		/// </summary>
		internal OBDELIXWordTaskPanesCollection() {
            owner = null;
		}
		
        internal OBDELIXWordTaskPanesCollection(OBDELIXWordTaskPanesManager owner) {
            this.owner = owner;
        }
		#endregion
		
        ~OBDELIXWordTaskPanesCollection() {
            Dispose();
        }

        public void Dispose() {
            // The flag is set first so a second Dispose or the finalizer does nothing.
            if (!disposed) {
                disposed = true;
                if (this.Count > 0) {
                    Clear();
                }
                //Release reference to item collection
                owner = null;
				GC.SuppressFinalize(this);                
            }
                
        }
        #region Copy
        /// <summary>
		/// Get copy of collection.
		/// </summary>
		public OBDELIXWordTaskPanesCollection Copy() {
            // Shallow copy: the same item objects are added, and Add runs OnInsertComplete, which
            // points each item's Collection at the new copy.
            OBDELIXWordTaskPanesCollection coll = new OBDELIXWordTaskPanesCollection(owner);
			foreach (OBDELIXWordTaskPanesCollectionItem item in this.List) {
			    coll.Add(item);
			}
			return coll;
		}
        #endregion

        public void Clear()
        {
            // In design mode items are only dropped from the list and not disposed.
            if (Owner != null && !Owner.DesignModeInternal)
            {
                // Each item is removed from this list before it is disposed, so the list shrinks
                // each pass even when the item's Collection is a copy.
                while (List.Count > 0)
                {
                    OBDELIXWordTaskPanesCollectionItem item = this[0];
                    Remove(item);
                    item.Dispose();
                }
            }
            base.Clear();
        }

        #region Owner
        /// <summary>
        /// Gets the <see cref="OBDELIXWordTaskPanesManager"/> which owns the collection.
        /// </summary>
        public OBDELIXWordTaskPanesManager Owner {
            get {
                return owner;
            }
        }
        #endregion
		#region Collaboration

		#region Item

		/// <summary>
		/// Gets <see cref="OBDELIXWordTaskPanesCollectionItem"/> class.
		/// </summary>
		public OBDELIXWordTaskPanesCollectionItem this[int index] {
			get {
				return (OBDELIXWordTaskPanesCollectionItem)List[index];
			}
		}

		#endregion
		#region Add

		/// <summary>
		/// Adds a <b>OBDELIXWordTaskPanesCollectionItem</b> in the collection.
		/// </summary>
		/// <param name="formsItem">The <b>OBDELIXWordTaskPanesCollectionItem</b> to add.</param>
		/// <returns><b>OBDELIXWordTaskPanesCollectionItem</b>.</returns>
		public OBDELIXWordTaskPanesCollectionItem Add(OBDELIXWordTaskPanesCollectionItem formsItem)	{
			// A duplicate is ignored and the existing instance is returned, so an item appears in
			// the list at most once.
			if (List.Contains(formsItem)) return formsItem;
            if (List.Add(formsItem) >= 0) return formsItem;
            return null;
		}	
		#endregion
		#region Clear
		
		/// <summary>
		/// Removes all items from the collection.
		/// </summary> 
		protected override void OnClear() {
			base.OnClear();
		}
		#endregion
		#region RemoveAt

		/// <summary>
		/// Remove one <b>OBDELIXWordTaskPanesCollectionItem</b> from the collection
		/// specified by its index.
		/// </summary>
		/// <param name="index">The index of the item to delete.</param>
		public void RemoveAt(int index) {
			// The item's pane instances are deleted before it leaves the list.
			this[index].DeleteAllForms();
			List.RemoveAt(index);
		}
		#endregion
	    #region Contains

		/// <summary>
		/// Check if specified form item is part of collection.
		/// </summary>
		/// <param name="formsItem">The form item to look for in collection.</param>
		/// <returns>Index of form item if present, -1 otherwise.</returns>
		public int IndexOf(OBDELIXWordTaskPanesCollectionItem formsItem) {
			return List.IndexOf(formsItem);
		}

		/// <summary>
		/// Check if specified form item is part of the collection.
		/// </summary>
		/// <param name="formsItem">The form item to look for in collection.</param>
		/// <returns>True if present, false otherwise.</returns>
		public bool Contains(OBDELIXWordTaskPanesCollectionItem formsItem) {
			return List.Contains(formsItem);
		}
		#endregion
		#region On Insert/Remove
		
		protected override void OnInsertComplete(int index, object value) {
			base.OnInsertComplete(index, value);
			// Sets the item's back-reference, which FormsManager and ItemRegistryKey depend on.
			if (value as OBDELIXWordTaskPanesCollectionItem != null)
                (value as OBDELIXWordTaskPanesCollectionItem).SetCollection(this);
		}
		#endregion
		#region Remove
		/// <summary>
		/// Removes specific item from collection.
		/// </summary>
		/// <param name="formsItem">The form item to remove from collection</param>
		public void Remove(OBDELIXWordTaskPanesCollectionItem formsItem) {  
			// An item not in the list is ignored, and its panes are left alone.
			if (List.IndexOf(formsItem) == -1) return;
			formsItem.DeleteAllForms();
			List.Remove(formsItem); 
		}
		#endregion
		#endregion
	}
	#endregion
	
}
