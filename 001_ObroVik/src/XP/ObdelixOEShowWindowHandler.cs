using System;
using ObroVik.Extensions;

namespace ObroVik.XP
{
	/// <summary>
	/// An audited Outlook Express pane was shown or hidden.
	/// </summary>
	internal delegate void ObdelixOEShowWindowHandler(ObdelixItemType Item, IntPtr Handle, bool Visible);
}
