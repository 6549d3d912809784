namespace CodeLib.DTS
{
	using System;

	// DTS types that _Package.cs, _Package2.cs, DTSWrapper.cs, SSIS_SSDT_Objects.cs and the
	// Column/Connection files name but no file declared. Enum members are the ones
	// PackageBuilder.vb sets; the rest are used only as member types.

	public enum DTSStepExecResult { DTSStepExecResult_Success = 0, DTSStepExecResult_Failure = 1 }
	public enum DTSPackagePriorityClass { DTSPriorityClass_Normal = 2 }
	public enum DTSLineageOptions { DTSLineage_None = 0 }
	public enum DTSIsolationLevel { DTSIsoLevel_ReadCommitted = 4096 }
	public enum DTSRepositoryMetadataOptions { DTSReposMetadata_Default = 0 }
	public enum DTSSQLServerStorageFlags { DTSSQLStgFlag_Default = 0 }
	public enum DTSPackageType { DTSPkgType_Default = 0 }
	public enum DTSStepExecStatus { DTSStepExecStat_Waiting = 1 }
	public enum DTSStepRelativePriority { DTSStepRelativePriority_Normal = 3 }
	public enum DTSForceMode { DTSForceMode_Default = 0, DTSForceMode_Always = 1 }
	public enum DTSRepositoryStorageFlags { }
	public enum DTSTaskExecResult { }
	public enum DTSExceptionFileOptions { }
	public enum DTSFastLoadOptions { }

	public interface IDTSStdObject { }
	public interface CustomTask { }

	/// <summary>
	/// The package's connections; PackageBuilder.vb makes one with New(providerId) and adds it.
	/// </summary>
	public interface Connections : System.Collections.IEnumerable
	{
		Connection New(string ProviderID);
		void Add(Connection oConnection);
	}

	// Named by PackageEvents_Event's ComEventInterface attribute; there is no COM source to
	// connect to on this machine, so nothing creates it.
	internal class PackageEvents_EventProvider { }
}
