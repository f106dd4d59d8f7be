using System;

namespace ObroVik.PP
{
	/// <summary>
	/// Marks a property the visual designer of the pane items shows.
	/// </summary>
	[AttributeUsage(AttributeTargets.Property)]
	internal sealed class SupportedInVisualDesignerAttribute : Attribute
	{
	}
}
