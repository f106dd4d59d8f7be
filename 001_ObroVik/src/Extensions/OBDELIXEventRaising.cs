using System;

namespace ObroVik.Extensions
{
	internal enum EventOptions
	{
		/// <summary>
		/// Region state may not change while the handler runs.
		/// </summary>
		LockRegionState,
		AvailableRegionState
	}

	/// <summary>
	/// Marks the raising of a user event for the length of a using block: it logs the event and, with
	/// EventOptions.LockRegionState, keeps RegionStateLocked true until disposed.
	/// </summary>
	internal class OBDELIXEventRaising : IDisposable
	{
		[ThreadStatic]
		static int lockCount;
		readonly bool locks;
		bool disposed;

		public static bool RegionStateLocked
		{
			get { return lockCount > 0; }
		}

		public OBDELIXEventRaising(string eventName, EventOptions options)
		{
			locks = options == EventOptions.LockRegionState;
			if (locks)
				lockCount++;
			Log.AddMessage("Raise " + eventName);
			Log.AddIndent();
		}

		public void Dispose()
		{
			if (disposed)
				return;
			disposed = true;
			if (locks)
				lockCount--;
			Log.RemoveIndent();
		}
	}
}
