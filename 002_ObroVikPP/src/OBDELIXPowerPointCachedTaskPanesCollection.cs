/*
 * Owns the pane instances an item created. Add links each pane back to this collection through
 * SetCollection, and RemoveAt and Dispose take a pane out of the list before disposing it.
 */
using System;
using System.Collections;

namespace ObroVik.PP
{
	/// <summary>
	/// The pane instances an item has created. Removing an instance disposes it.
	/// </summary>
	internal sealed class OBDELIXPowerPointCachedTaskPanesCollection : IEnumerable, IDisposable
	{
		private ArrayList instances = new ArrayList();

		internal ArrayList Instances
		{
			// Hands out this same list, not a copy, so the holder sees later adds and removals.
			get { return this.instances; }
		}
		internal int Count
		{
			get { return this.instances.Count; }
		}
		internal OBDELIXPowerPointTaskPane this[int index]
		{
			get { return (OBDELIXPowerPointTaskPane)this.instances[index]; }
		}
		internal void Add(OBDELIXPowerPointTaskPane pane)
		{
			this.instances.Add(pane);
			pane.SetCollection(this);
		}
		internal void RemoveAt(int index)
		{
			OBDELIXPowerPointTaskPane pane = this[index];
			this.instances.RemoveAt(index);
			// A null entry is removed without a Dispose call.
			if (pane != null)
				pane.Dispose();
		}
		public IEnumerator GetEnumerator()
		{
			return this.instances.GetEnumerator();
		}
		public void Dispose()
		{
			// Removing from the end means no element shifts; three panes are disposed at index 2,
			// then 1, then 0.
			while (this.instances.Count > 0)
				this.RemoveAt(this.instances.Count - 1);
		}
	}
}
