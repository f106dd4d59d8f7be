using System;
using System.Reflection;

namespace ObroVik.Extensions
{
	internal static class Globals
	{
		/// <summary>
		/// Window class of Word's main window.
		/// </summary>
		public const string WordWindowClassName = "OpusApp";
		/// <summary>
		/// Registry subkey that holds the PowerPoint task panes' settings.
		/// </summary>
		public const string ADXPPForm = "ADXPPForm";

		public static string ProductVersionAndPackage()
		{
			AssemblyName name = typeof(Globals).Assembly.GetName();
			return name.Name + " " + name.Version;
		}

		/// <summary>
		/// Class names are compared exactly; null counts as empty.
		/// </summary>
		public static bool CompareOBDELIXStrings(string s1, string s2)
		{
			return string.Equals(s1 ?? string.Empty, s2 ?? string.Empty, StringComparison.Ordinal);
		}
	}
}
