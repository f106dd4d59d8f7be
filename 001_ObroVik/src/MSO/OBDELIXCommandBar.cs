/*
 * Command bars and buttons that the add-in module places in the host's CommandBars. A bar only
 * learns the module on Connect and builds nothing until Create, which the module calls when
 * startup completes. Create reads CommandBars from the host Application, reuses a bar of the same
 * name or adds one, creates each button and shows the bar. Remove, called at shutdown for
 * Temporary bars and on Disconnect, unhooks the buttons and deletes the bar. Button values set
 * before Create are kept in fields and copied over on Create; values set afterwards also go
 * straight to the Office button.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.Office.Core;

namespace ObroVik.MSO
{
	public delegate void OBDELIXClick_EventHandler(object sender);

	/// <summary>The buttons of a command bar, in the order added.</summary>
	public class OBDELIXCommandBarControlCollection : Collection<OBDELIXCommandBarButton>
	{
	}

	/// <summary>
	/// A command bar of the add-in module: created in the host's CommandBars when startup completes, removed at
	/// shutdown when Temporary.
	/// </summary>
	[ToolboxItem(false)]
	public class OBDELIXCommandBar : Component, IOBDELIXHostComponent
	{
		/// <summary>
		/// Set only between Connect and Disconnect; Create does nothing without it.
		/// </summary>
		private OBDELIXAddinModule module;
		/// <summary>
		/// The Office bar while it exists; null before Create and after Remove, which keeps each of
		/// them from acting twice.
		/// </summary>
		private CommandBar bar;

		public OBDELIXCommandBar()
		{
			Controls = new OBDELIXCommandBarControlCollection();
		}

		public OBDELIXCommandBar(IContainer container) : this()
		{
			if (container != null) container.Add(this);
		}

		public string CommandBarName { get; set; }
		public string CommandBarTag { get; set; }
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public OBDELIXCommandBarControlCollection Controls { get; private set; }
		public OBDELIXMsoBarPosition Position { get; set; }
		public OBDELIXMsoBarProtection Protection { get; set; }
		public bool Temporary { get; set; }
		public int UpdateCounter { get; set; }

		void IOBDELIXHostComponent.Connect(OBDELIXAddinModule module)
		{
			this.module = module;
		}

		void IOBDELIXHostComponent.Disconnect()
		{
			// Removes the bar before dropping the module, while the host's bar is still reachable.
			Remove();
			module = null;
		}

		/// <summary>Creates the bar (or takes the one of that name) in the host's CommandBars, with its buttons.</summary>
		internal void Create()
		{
			if (module == null || bar != null) return;
			// Read through reflection because HostApplication is typed object and can be any of
			// the supported hosts.
			CommandBars bars = (CommandBars)module.HostApplication.GetType().GetProperty("CommandBars").GetValue(module.HostApplication, null);
			// An existing bar named CommandBarName is taken instead of adding a second one, and
			// Remove deletes it either way. Position converts to Office's value by number.
			bar = bars[CommandBarName] ?? bars.Add(CommandBarName, (int)Position, false, Temporary);
			// Buttons are added in collection order, which becomes their order on the bar.
			foreach (OBDELIXCommandBarButton button in Controls) button.Create(bar);
			bar.Visible = true;
		}

		internal void Remove()
		{
			if (bar == null) return;
			// Releasing first unhooks every OfficeClick, so no Click reaches a button whose bar is
			// deleted.
			foreach (OBDELIXCommandBarButton button in Controls) button.Release();
			bar.Delete();
			bar = null;
		}
	}

	/// <summary>A command-bar button: Click is raised from the Office button's Click; Caption, Enabled and Visible are passed on.</summary>
	[ToolboxItem(false)]
	public class OBDELIXCommandBarButton : Component
	{
		/// <summary>
		/// Null until Create and after Release; the setters use this to decide whether to push a
		/// value to Office.
		/// </summary>
		private CommandBarButton button;
		private string caption = "";
		private bool enabled = true;
		private bool visible = true;

		public OBDELIXCommandBarButton()
		{
		}

		public OBDELIXCommandBarButton(IContainer container) : this()
		{
			if (container != null) container.Add(this);
		}

		public string Caption {
			get { return caption; }
			set { caption = value; if (button != null) button.Caption = value; }
		}
		public bool Enabled {
			get { return enabled; }
			set { enabled = value; if (button != null) button.Enabled = value; }
		}
		public bool Visible {
			get { return visible; }
			set { visible = value; if (button != null) button.Visible = value; }
		}
		public string ControlTag { get; set; }
		public bool DisableStandardAction { get; set; }
		public int FaceID { get; set; }
		public int Height { get; set; }
		public OBDELIXMsoCommandBarButtonHyperlinkType HyperlinkType { get; set; }
		public ImageList ImageList { get; set; }
		public Color ImageTransparentColor { get; set; }
		public OBDELIXMsoButtonState State { get; set; }
		public OBDELIXMsoButtonStyle Style { get; set; }
		public bool Temporary { get; set; }
		public int UpdateCounter { get; set; }
		public ADXOLItemTypeAction OlItemTypeAction { get; set; }

		public event OBDELIXClick_EventHandler Click;

		internal void Create(CommandBar bar)
		{
			// Each call adds a new Office button, and Temporary goes to Office as that button's
			// own flag.
			button = (CommandBarButton)bar.Controls.Add(MsoControlType.msoControlButton, null, null, null, Temporary);
			button.Caption = caption;
			button.Tag = ControlTag;
			button.Enabled = enabled;
			button.Visible = visible;
			button.Click += OfficeClick;
		}

		internal void Release()
		{
			if (button == null) return;
			button.Click -= OfficeClick;
			button = null;
		}

		private void OfficeClick(CommandBarButton Ctrl, ref bool CancelDefault)
		{
			// With DisableStandardAction set, the host's own action is cancelled before the Click
			// handlers run.
			if (DisableStandardAction) CancelDefault = true;
			// The delegate is copied first, so a handler removed meanwhile cannot leave it null
			// between the check and the call.
			OBDELIXClick_EventHandler h = Click;
			if (h != null) h(this);
		}
	}
}
