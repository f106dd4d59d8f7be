namespace ObroVik.Extensions
{
	internal struct AuditKey
	{
		public bool EnableAction;
		public AuditKeyState State;
	}
}
