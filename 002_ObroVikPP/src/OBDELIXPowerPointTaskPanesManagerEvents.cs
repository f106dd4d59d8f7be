/*
 * Declares the manager's initialize, before-instance-create and error delegates and their argument
 * classes. Each args class has an internal constructor, so only the library creates them, and an
 * empty explicit Dispose.
 */
using System;

namespace ObroVik.PP
{
	public delegate void OBDELIXInitializeEventHandler(object sender, OBDELIXInitializeEventArgs e);
	public delegate void OBDELIXBeforeTaskPaneInstanceCreateEventHandler(object sender, OBDELIXBeforeTaskPaneInstanceCreateEventArgs e);
	public delegate void OBDELIXErrorEventHandler(object sender, OBDELIXErrorEventArgs e);

	public class OBDELIXInitializeEventArgs : EventArgs, IDisposable
	{
		internal OBDELIXInitializeEventArgs() { }
		/// <summary>
		/// Does nothing; being explicit, it is reached only through IDisposable, e.g. a using
		/// block.
		/// </summary>
		void IDisposable.Dispose() { }
	}

	/// <summary>
	/// Setting Cancel stops the instance of the item's pane from being created.
	/// </summary>
	public class OBDELIXBeforeTaskPaneInstanceCreateEventArgs : EventArgs, IDisposable
	{
		/// <summary>
		/// The item whose pane is about to be created, set once at construction.
		/// </summary>
		private OBDELIXPowerPointTaskPanesCollectionItem item;
		internal OBDELIXBeforeTaskPaneInstanceCreateEventArgs(OBDELIXPowerPointTaskPanesCollectionItem item)
		{
			this.item = item;
		}
		public OBDELIXPowerPointTaskPanesCollectionItem Item
		{
			get { return this.item; }
		}
		/// <summary>
		/// Starts false, so the instance is created unless a handler sets it to true.
		/// </summary>
		public bool Cancel { get; set; }
		void IDisposable.Dispose() { }
	}

	/// <summary>
	/// Setting Handled stops the default error handling.
	/// </summary>
	public class OBDELIXErrorEventArgs : EventArgs, IDisposable
	{
		/// <summary>
		/// The exception being reported, set once at construction.
		/// </summary>
		private Exception error;
		internal OBDELIXErrorEventArgs(Exception error)
		{
			this.error = error;
		}
		public Exception Error
		{
			get { return this.error; }
		}
		/// <summary>
		/// Starts false, so the default error handling runs unless a handler sets it.
		/// </summary>
		public bool Handled { get; set; }
		void IDisposable.Dispose() { }
	}
}
