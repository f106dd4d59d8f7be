/*
 * A read-only view over a list of pane instances given at construction. Once Dispose drops the
 * list, Count returns 0 and enumeration yields nothing.
 */
using System;
using System.Collections;

namespace ObroVik.PP
{
	/// <summary>
	/// The read-only view of the pane instances an item has created.
	/// </summary>
	public sealed class OBDELIXPowerPointTaskPaneInstancesCollection : IEnumerable
	{
		private ArrayList instances;

		internal OBDELIXPowerPointTaskPaneInstancesCollection(ArrayList instances)
		{
			// The list is kept, not copied, so later changes to it show through this view.
			this.instances = instances;
		}
		public int Count
		{
			// Zero once Dispose has set instances to null.
			get { return this.instances == null ? 0 : this.instances.Count; }
		}
		public OBDELIXPowerPointTaskPane this[int index]
		{
			get { return (OBDELIXPowerPointTaskPane)this.instances[index]; }
		}
		public IEnumerator GetEnumerator()
		{
			// After Dispose, an empty list is enumerated instead.
			return (this.instances == null ? new ArrayList() : this.instances).GetEnumerator();
		}
		internal void Dispose()
		{
			this.instances = null;
		}
	}
}
