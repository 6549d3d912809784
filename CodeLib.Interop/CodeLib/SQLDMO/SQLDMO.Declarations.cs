namespace CodeLib.SQLDMO
{
	using System;

	// SQL-DMO types the SQLDMO files name but no file declared. Parent and SQLServers.Item are
	// typed with them; ConnectionDialog.vb walks ServerGroup.RegisteredServers.

	public interface _IVSQLDMOStdObject { }
	public interface _SQLServer { }

	public interface _ServerGroup
	{
		RegisteredServers RegisteredServers { get; }
	}
}
