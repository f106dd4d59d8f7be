namespace ObroVik.Extensions
{
	/// <summary>
	/// How ObdelixTheme draws a region frame: a plain line or the themed (Office 2003 and later)
	/// frame.
	/// </summary>
	internal enum DrawMode
	{
		drwSimple = 0,
		drwThemed = 1
	}
}
