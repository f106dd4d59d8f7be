using System;

namespace ObroVik.WD {
	/// <summary>
	/// Which pane GetCurrentTaskPaneInstance looks for: a visible one, or a visible one that has
	/// the focus.
	/// </summary>
	internal enum EmbeddedFormStates {
		Visible,
		Active
	}

	/// <summary>
	/// Marks a property the visual designer of the Word pane items shows.
	/// </summary>
	[AttributeUsage(AttributeTargets.Property)]
	internal sealed class SupportedInVisualDesignerAttribute : Attribute {
	}
}
