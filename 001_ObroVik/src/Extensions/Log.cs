using System;
using System.Diagnostics;

namespace ObroVik.Extensions
{
	/// <summary>
	/// Writes the framework's log lines to System.Diagnostics.Trace, indented by the current depth.
	/// </summary>
	internal static class Log
	{
		[ThreadStatic]
		static int indent;

		static void Write(string kind, string text)
		{
			Trace.WriteLine(new string(' ', indent * 2) + kind + text, "ObroVik");
		}

		public static void AddMessage(string message)
		{
			Write(string.Empty, message);
		}

		public static void AddWarning(string message)
		{
			Write("Warning: ", message);
		}

		public static void AddException(string message, string details)
		{
			Write("Exception: ", message + Environment.NewLine + details);
		}

		public static void AddSystemInfo(string message)
		{
			Write("Info: ", message);
		}

		public static void AddIndent()
		{
			indent++;
		}

		/// <summary>
		/// An unmatched call leaves the depth at zero.
		/// </summary>
		public static void RemoveIndent()
		{
			if (indent > 0)
				indent--;
		}
	}

	/// <summary>
	/// Logs a block's name and indents the lines written until it is disposed.
	/// </summary>
	internal class LogIndent : IDisposable
	{
		public LogIndent(string name)
		{
			Log.AddMessage(name);
			Log.AddIndent();
		}

		public void Dispose()
		{
			Log.RemoveIndent();
		}
	}
}
