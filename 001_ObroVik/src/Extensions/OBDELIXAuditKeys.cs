/*
 * Reports whether a key is pressed by reading GetKeyState each time the indexer is used.
 */
using System.Windows.Forms;

namespace ObroVik.Extensions
{
	/// <summary>
	/// OBDELIXAuditKeys - audit the keys
	/// </summary>	
	internal class OBDELIXAuditKeys
	{
		public const int HightKey = 0x00FF;
	    AuditKey auditKey;

        public AuditKey this[Keys key]
		{
			get
			{
				auditKey.EnableAction = true;
				auditKey.State = AuditKeyState.csReleased;

				short h = WindowsAPI.GetKeyState((int)key);
				// The key counts as pressed only when bit 0x0080 of the state is set; otherwise it
				// is released.
				if((h & 0x0080) > 0)
					auditKey.State = AuditKeyState.csPressed;

				return auditKey;
			}
            }
	}
}
