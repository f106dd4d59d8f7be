using System;
using System.Collections;

namespace ObroVik.WD {
	/// <summary>
	/// The panes an item has created. Removing a pane disposes it.
	/// </summary>
	internal sealed class OBDELIXWordCachedTaskPanesCollection : IEnumerable, IDisposable {
		private ArrayList instances = new ArrayList();

		internal ArrayList Instances {
			get { return instances; }
		}

		public int Count {
			get { return instances.Count; }
		}

		public OBDELIXWordTaskPane this[int index] {
			get { return (OBDELIXWordTaskPane)instances[index]; }
		}

		public void Add(OBDELIXWordTaskPane pane) {
			instances.Add(pane);
		}

		/// <summary>
		/// The pane leaves the list before it is disposed, so its Dispose sees it already gone.
		/// </summary>
		public void RemoveAt(int index) {
			OBDELIXWordTaskPane pane = this[index];
			instances.RemoveAt(index);
			if (pane != null) {
				pane.Dispose();
			}
		}

		public IEnumerator GetEnumerator() {
			// A copy, so a pane removed while the caller walks the list does not break the walk.
			return ((ArrayList)instances.Clone()).GetEnumerator();
		}

		public void Dispose() {
			while (instances.Count > 0) {
				RemoveAt(instances.Count - 1);
			}
		}
	}

	/// <summary>
	/// Read-only view of an item's created panes.
	/// </summary>
	public sealed class OBDELIXWordTaskPaneInstancesCollection : IEnumerable, IDisposable {
		internal OBDELIXWordTaskPaneInstancesCollection(ArrayList instances) {
			this.list = instances;
		}

		private ArrayList list;

		public OBDELIXWordTaskPane this[int index] {
			get { return (OBDELIXWordTaskPane)list[index]; }
		}

		public int Count {
			get { return list.Count; }
		}

		public IEnumerator GetEnumerator() {
			return list.GetEnumerator();
		}

		public void Dispose() {
			list = new ArrayList();
		}
	}
}
