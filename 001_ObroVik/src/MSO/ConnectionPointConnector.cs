using System;
using System.Collections.Generic;
using System.Reflection;

namespace ObroVik.MSO
{
	/// <summary>
	/// Joins an event sink to a source, as a COM connection point does: the sink's interface with the given Guid
	/// names the methods, and each is joined to the source's .NET event of the same name. Dispose leaves them.
	/// </summary>
	internal sealed class ConnectionPointConnector : IDisposable
	{
		private readonly object source;
		private readonly List<KeyValuePair<EventInfo, Delegate>> joined = new List<KeyValuePair<EventInfo, Delegate>>();

		internal ConnectionPointConnector(object sink, object source, Guid iid)
		{
			this.source = source;
			Type sinkInterface = null;
			foreach (Type i in sink.GetType().GetInterfaces()) {
				if (i.GUID == iid) sinkInterface = i;
			}
			if (sinkInterface == null) throw new ArgumentException("The sink does not implement the interface " + iid.ToString("B"));
			InterfaceMapping map = sink.GetType().GetInterfaceMap(sinkInterface);
			for (int n = 0; n < map.InterfaceMethods.Length; n++) {
				EventInfo e = source.GetType().GetEvent(map.InterfaceMethods[n].Name);
				if (e == null) continue;
				Delegate d = Delegate.CreateDelegate(e.EventHandlerType, sink, map.TargetMethods[n]);
				e.AddEventHandler(source, d);
				joined.Add(new KeyValuePair<EventInfo, Delegate>(e, d));
			}
		}

		public void Dispose()
		{
			foreach (KeyValuePair<EventInfo, Delegate> p in joined) p.Key.RemoveEventHandler(source, p.Value);
			joined.Clear();
		}
	}
}
