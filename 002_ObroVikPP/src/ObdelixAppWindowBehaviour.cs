using System;

namespace ObroVik.PP
{
	/// <summary>
	/// How the host's app windows behave towards the panes; one per process.
	/// </summary>
	internal abstract class ObdelixAppWindowBehaviour : IDisposable
	{
		internal static ObdelixAppWindowBehaviour Singleton;

		internal static void DisposeSingleton()
		{
			if (Singleton != null)
			{
				Singleton.Dispose();
				Singleton = null;
			}
		}
		public virtual void Dispose()
		{
		}
	}

	internal sealed class ObdelixPowerPointAppWindowBehaviour : ObdelixAppWindowBehaviour
	{
	}
}
