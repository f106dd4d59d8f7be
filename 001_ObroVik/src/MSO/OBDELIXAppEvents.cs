/*
 * Relays application events from Word, Excel or PowerPoint to .NET events on components in the
 * add-in module's container. On Connect, a component whose App matches the module's HostType
 * creates a private sink that implements the host's event interface. It joins that sink to the
 * host Application through ConnectionPointConnector, keyed by SinkGuid. Each sink method calls
 * back into its owner, which raises the matching event with itself as sender. Disconnect disposes
 * the connector, which removes the joined handlers. The three subclasses differ only in App,
 * SinkGuid and the sink they create.
 */
using System;
using System.ComponentModel;
using Microsoft.Office.Core;
using Word = Microsoft.Office.Interop.Word;
using Excel = Microsoft.Office.Interop.Excel;
using PowerPoint = Microsoft.Office.Interop.PowerPoint;

namespace ObroVik.MSO
{
	/// <summary>
	/// hostObj is the document, workbook or presentation that owns the window, and window is the
	/// host's window object, both passed on as the host gives them.
	/// </summary>
	public delegate void OBDELIXWindow_EventHandler(object sender, object hostObj, object window);

	/// <summary>
	/// An application-events component: while the module is connected to its application, it joins the
	/// application's events through a sink; in another host it does nothing.
	/// </summary>
	[ToolboxItem(false)]
	public abstract class OBDELIXAppEventsBase : Component, IOBDELIXHostComponent
	{
		/// <summary>
		/// Non-null only while joined, so it both keeps Connect from joining twice and is what
		/// Disconnect undoes.
		/// </summary>
		private ConnectionPointConnector connector;

		protected OBDELIXAppEventsBase() { }

		protected OBDELIXAppEventsBase(IContainer container)
		{
			// Being in the container is what lets the module find this component and call Connect
			// and Disconnect on it.
			if (container != null) container.Add(this);
		}

		internal abstract OBDELIXOfficeHostApp App { get; }
		internal abstract object CreateSink();
		internal abstract Guid SinkGuid { get; }

		void IOBDELIXHostComponent.Connect(OBDELIXAddinModule module)
		{
			// A component for another host stays unjoined: in Excel (HostType ohaExcel = 1), a
			// Word component (App ohaWord = 2) raises nothing. The connector throws
			// ArgumentException when the sink has no interface with SinkGuid, so SinkGuid and
			// CreateSink must name the same interface.
			if (module.HostType == App && connector == null) connector = new ConnectionPointConnector(CreateSink(), module.HostApplication, SinkGuid);
		}

		void IOBDELIXHostComponent.Disconnect()
		{
			if (connector != null) {
				connector.Dispose();
				// Clearing the field after disposing lets a later Connect join again.
				connector = null;
			}
		}

		protected void RaiseWindow(OBDELIXWindow_EventHandler h, object hostObj, object window)
		{
			// An event with no handler attached is dropped.
			if (h != null) h(this, hostObj, window);
		}

		protected void Raise(EventHandler h)
		{
			if (h != null) h(this, EventArgs.Empty);
		}
	}

	public class OBDELIXWordAppEvents : OBDELIXAppEventsBase
	{
		public OBDELIXWordAppEvents() { }
		public OBDELIXWordAppEvents(IContainer container) : base(container) { }

		public event OBDELIXWindow_EventHandler WindowActivate;
		public event EventHandler Startup;
		public event EventHandler Quit;

		internal override OBDELIXOfficeHostApp App { get { return OBDELIXOfficeHostApp.ohaWord; } }
		/// <summary>
		/// Must be the GUID of the interface Sink implements, because the connector picks the
		/// sink's interface by this GUID.
		/// </summary>
		internal override Guid SinkGuid { get { return typeof(Word.ApplicationEvents4).GUID; } }
		internal override object CreateSink() { return new Sink(this); }

		private sealed class Sink : Word.ApplicationEvents4
		{
			/// <summary>
			/// The sink raises its owner's events, so handlers see the component as sender, not the
			/// sink.
			/// </summary>
			private readonly OBDELIXWordAppEvents owner;
			internal Sink(OBDELIXWordAppEvents owner) { this.owner = owner; }
			public void Startup() { owner.Raise(owner.Startup); }
			public void Quit() { owner.Raise(owner.Quit); }
			public void WindowActivate(Word.Document Doc, Word.Window Wn) { owner.RaiseWindow(owner.WindowActivate, Doc, Wn); }
		}
	}

	public class OBDELIXExcelAppEvents : OBDELIXAppEventsBase
	{
		public OBDELIXExcelAppEvents() { }
		public OBDELIXExcelAppEvents(IContainer container) : base(container) { }

		public event OBDELIXWindow_EventHandler WindowActivate;

		internal override OBDELIXOfficeHostApp App { get { return OBDELIXOfficeHostApp.ohaExcel; } }
		internal override Guid SinkGuid { get { return typeof(Excel.AppEvents).GUID; } }
		internal override object CreateSink() { return new Sink(this); }

		private sealed class Sink : Excel.AppEvents
		{
			private readonly OBDELIXExcelAppEvents owner;
			internal Sink(OBDELIXExcelAppEvents owner) { this.owner = owner; }
			public void WindowActivate(Excel.Workbook Wb, Excel.Window Wn) { owner.RaiseWindow(owner.WindowActivate, Wb, Wn); }
		}
	}

	public class OBDELIXPowerPointAppEvents : OBDELIXAppEventsBase
	{
		public OBDELIXPowerPointAppEvents() { }
		public OBDELIXPowerPointAppEvents(IContainer container) : base(container) { }

		public event OBDELIXWindow_EventHandler WindowActivate;

		internal override OBDELIXOfficeHostApp App { get { return OBDELIXOfficeHostApp.ohaPowerPoint; } }
		internal override Guid SinkGuid { get { return typeof(PowerPoint.EApplication).GUID; } }
		internal override object CreateSink() { return new Sink(this); }

		private sealed class Sink : PowerPoint.EApplication
		{
			private readonly OBDELIXPowerPointAppEvents owner;
			internal Sink(OBDELIXPowerPointAppEvents owner) { this.owner = owner; }
			public void WindowActivate(PowerPoint.Presentation Pres, PowerPoint.DocumentWindow Wn) { owner.RaiseWindow(owner.WindowActivate, Pres, Wn); }
		}
	}
}
