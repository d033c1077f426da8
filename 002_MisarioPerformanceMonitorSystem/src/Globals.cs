using Misario.Utility.Data;

namespace Misario.Utility.Globals
{
	/// <summary>
	/// The settings Tests reads: the working folder, [Environment] working in Misario.INI.
	/// </summary>
	public static class IniSettings
	{
		public static string WorkingPath
		{
			get
			{
				return INIHelpers.GetPrivateProfileString("working", "", "Environment", "");
			}
		}
	}
}
