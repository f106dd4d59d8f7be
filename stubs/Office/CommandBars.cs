// Stand-in for office.dll's CommandBars: each CommandBar is shown as a tool strip of the application window,
// each CommandBarButton as a tool strip button that raises Click(button, ref cancelDefault).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Microsoft.Office.Core
{
	public enum MsoControlType
	{
		msoControlButton = 1
	}

	public delegate void _CommandBarButtonEvents_ClickEventHandler(CommandBarButton Ctrl, ref bool CancelDefault);

	public class CommandBars : IEnumerable
	{
		readonly List<CommandBar> bars = new List<CommandBar>();
		internal readonly ToolStripPanel Panel;

		internal CommandBars(ToolStripPanel panel)
		{
			Panel = panel;
		}

		public int Count { get { return bars.Count; } }

		/// <summary>By name (case-insensitive) or by 1-based index; null when no bar has that name.</summary>
		public CommandBar this[object Index] {
			get {
				if (Index is string) return bars.Find(b => string.Equals(b.Name, (string)Index, StringComparison.OrdinalIgnoreCase));
				return bars[Convert.ToInt32(Index) - 1];
			}
		}

		/// <summary>
		/// Position, MenuBar and Temporary are ignored, so every bar joins the one top panel and
		/// starts hidden, as a new Office bar does.
		/// </summary>
		public CommandBar Add(object Name = null, object Position = null, object MenuBar = null, object Temporary = null)
		{
			string name = Name as string ?? "Custom " + (bars.Count + 1);
			if (this[name] != null) throw new ArgumentException("A command bar named " + name + " exists already.");
			CommandBar bar = new CommandBar(this, name);
			bars.Add(bar);
			Panel.Join(bar.Strip);
			return bar;
		}

		internal void Remove(CommandBar bar)
		{
			bars.Remove(bar);
			Panel.Controls.Remove(bar.Strip);
			bar.Strip.Dispose();
		}

		public IEnumerator GetEnumerator() { return bars.ToArray().GetEnumerator(); }
	}

	public class CommandBar
	{
		readonly CommandBars owner;
		internal readonly ToolStrip Strip;

		internal CommandBar(CommandBars owner, string name)
		{
			this.owner = owner;
			Strip = new ToolStrip { Name = name, Text = name, Visible = false };
			Controls = new CommandBarControls(this);
		}

		public string Name { get { return Strip.Name; } }
		public bool Visible { get { return Strip.Visible; } set { Strip.Visible = value; } }
		public CommandBarControls Controls { get; private set; }

		public void Delete()
		{
			owner.Remove(this);
		}
	}

	public class CommandBarControls : IEnumerable
	{
		readonly CommandBar bar;
		readonly List<CommandBarControl> controls = new List<CommandBarControl>();

		internal CommandBarControls(CommandBar bar)
		{
			this.bar = bar;
		}

		public int Count { get { return controls.Count; } }
		public CommandBarControl this[object Index] { get { return controls[Convert.ToInt32(Index) - 1]; } }

		/// <summary>Only buttons (msoControlButton, the default) are made.</summary>
		public CommandBarControl Add(object Type = null, object Id = null, object Parameter = null, object Before = null, object Temporary = null)
		{
			// Id, Parameter and Temporary are ignored, while Office uses a nonzero Id to add the
			// built-in control with that id.
			if (Type != null && Convert.ToInt32(Type) != (int)MsoControlType.msoControlButton) throw new NotSupportedException("Only buttons are supported.");
			CommandBarButton button = new CommandBarButton(this);
			int before = Before == null ? controls.Count : Math.Min(Math.Max(Convert.ToInt32(Before) - 1, 0), controls.Count);
			controls.Insert(before, button);
			bar.Strip.Items.Insert(before, button.Item);
			return button;
		}

		internal void Remove(CommandBarControl control)
		{
			controls.Remove(control);
			bar.Strip.Items.Remove(control.Item);
			control.Item.Dispose();
		}

		public IEnumerator GetEnumerator() { return controls.ToArray().GetEnumerator(); }
	}

	public class CommandBarControl
	{
		readonly CommandBarControls owner;
		internal readonly ToolStripButton Item = new ToolStripButton();

		internal CommandBarControl(CommandBarControls owner)
		{
			this.owner = owner;
		}

		public string Caption { get { return Item.Text; } set { Item.Text = value; Fit(); } }
		public string Tag { get; set; }
		public string TooltipText { get { return Item.ToolTipText; } set { Item.ToolTipText = value; } }
		public bool Enabled { get { return Item.Enabled; } set { Item.Enabled = value; } }
		/// <summary>Kept apart from the item's Visible, which reads false while the bar is not shown.</summary>
		public bool Visible { get { return Item.Available; } set { Item.Available = value; Fit(); } }

		/// <summary>Sizes the bar to its visible buttons and redraws it: under Mono a bar keeps its first width.</summary>
		void Fit()
		{
			ToolStrip strip = Item.Owner;
			if (strip == null) return;
			strip.Width = strip.GetPreferredSize(Size.Empty).Width;
			strip.Invalidate();
		}

		public void Delete(object Temporary = null)
		{
			owner.Remove(this);
		}
	}

	public class CommandBarButton : CommandBarControl
	{
		internal CommandBarButton(CommandBarControls owner) : base(owner)
		{
			Item.Click += (s, e) => Execute();
		}

		public event _CommandBarButtonEvents_ClickEventHandler Click;

		/// <summary>Does what a click on the button does.</summary>
		public void Execute()
		{
			// Any CancelDefault a handler sets is dropped because this stub has no built-in action
			// to cancel, and unlike Office's Execute it runs no OnAction macro.
			bool cancel = false;
			_CommandBarButtonEvents_ClickEventHandler h = Click;
			if (h != null) h(this, ref cancel);
		}
	}
}
