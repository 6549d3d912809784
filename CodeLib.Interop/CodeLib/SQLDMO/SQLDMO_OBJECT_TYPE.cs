/*
 * Numbers the kinds of objects in the SQLDMO model, as returned by each interface's TypeOf member.
 * Values below 0x2000 are single bits that can be combined into masks. Larger values are whole
 * codes counted in 0x1000 steps and grouped by their upper hex digits, so bit tests must not mix
 * the two styles.
 */
namespace CodeLib.SQLDMO
{
    using System.CodeDom.Compiler;
    using System.Drawing.Design;
    using System.Runtime.InteropServices;

    [TypeLibType((short)0)]
    public enum SQLDMO_OBJECT_TYPE
    {
        /// <summary>
        /// Unknown and Index share 0x4000, so Enum.GetName may return either name for that value. A
        /// switch cannot list both, because duplicate case labels do not compile.
        /// </summary>
        SQLDMOObj_Unknown = 0x4000,
        /// <summary>
        /// Application is 0, the default value of this enum, so an unassigned field reads as
        /// Application.
        /// </summary>
        SQLDMOObj_Application = 0,
        SQLDMOObj_UserDefinedDatatype = 1,
        SQLDMOObj_SystemTable = 2,
        SQLDMOObj_View = 4,
        SQLDMOObj_UserTable = 8,
        SQLDMOObj_StoredProcedure = 0x10,
        SQLDMOObj_Default = 0x40,
        SQLDMOObj_Rule = 0x80,
        SQLDMOObj_Trigger = 0x100,
        SQLDMOObj_UserDefinedFunction = 0x1000,
        /// <summary>
        /// 0x11ff sets every single-bit value declared above it. 0x11fd is the same mask with bit
        /// 0x2, SystemTable, cleared. 0x13ff adds bit 0x200 to 0x11ff, and no member names that
        /// bit.
        /// </summary>
        SQLDMOObj_AllDatabaseUserObjects = 0x11fd,
        SQLDMOObj_AllDatabaseObjects = 0x11ff,
        SQLDMOObj_AllButSystemObjects = 0x13ff,
        /// <summary>
        /// SystemDatatype equals UserDefinedFunction at 0x1000, so the value alone cannot tell them
        /// apart.
        /// </summary>
        SQLDMOObj_SystemDatatype = 0x1000,
        /// <summary>
        /// From here the codes share bits with the flags above. For example, Group is 0x3000, so
        /// HasFlag(UserDefinedFunction) returns true for Group, and these codes should be compared
        /// with ==.
        /// </summary>
        SQLDMOObj_User = 0x2000,
        SQLDMOObj_Group = 0x3000,
        SQLDMOObj_Index = 0x4000,
        SQLDMOObj_Key = 0x5000,
        SQLDMOObj_Column = 0x6000,
        SQLDMOObj_DBObject = 0x7000,
        SQLDMOObj_DBOption = 0x8000,
        SQLDMOObj_ProcedureParameter = 0x9000,
        SQLDMOObj_Permission = 0xa000,
        SQLDMOObj_IntegratedSecurity = 0xb000,
        SQLDMOObj_Check = 0xc000,
        SQLDMOObj_DRIDefault = 0xd000,
        /// <summary>
        /// Server-level codes start at 0x20000. 0x30000 is skipped after 0x2f000, and 0x39000 is
        /// followed directly by 0x40000, so adding 0x1000 does not step from one member to the
        /// next.
        /// </summary>
        SQLDMOObj_SQLServer = 0x20000,
        SQLDMOObj_Database = 0x21000,
        SQLDMOObj_BackupDevice = 0x22000,
        SQLDMOObj_Login = 0x23000,
        SQLDMOObj_Language = 0x24000,
        SQLDMOObj_RemoteServer = 0x25000,
        SQLDMOObj_RemoteLogin = 0x26000,
        SQLDMOObj_Configuration = 0x27000,
        SQLDMOObj_ConfigValue = 0x28000,
        SQLDMOObj_QueryResults = 0x29000,
        SQLDMOObj_TransactionLog = 0x2a000,
        SQLDMOObj_Registry = 0x2b000,
        SQLDMOObj_Transfer = 0x2c000,
        SQLDMOObj_Backup = 0x2d000,
        SQLDMOObj_AutoProperty = 0x2e000,
        SQLDMOObj_ServerGroup = 0x2f000,
        SQLDMOObj_RegisteredServer = 0x31000,
        SQLDMOObj_BulkCopy = 0x32000,
        SQLDMOObj_FileGroup = 0x33000,
        SQLDMOObj_DBFile = 0x34000,
        SQLDMOObj_LogFile = 0x35000,
        SQLDMOObj_ServerRole = 0x36000,
        SQLDMOObj_DatabaseRole = 0x37000,
        SQLDMOObj_Restore = 0x38000,
        SQLDMOObj_LinkedServer = 0x39000,
        SQLDMOObj_LinkedServerLogin = 0x40000,
        SQLDMOObj_FullTextCatalog = 0x41000,
        SQLDMOObj_FullTextService = 0x42000,
        /// <summary>
        /// Replication codes run without gaps from 0x101000 to 0x118000.
        /// </summary>
        SQLDMOObj_TransPublication = 0x101000,
        SQLDMOObj_TransArticle = 0x102000,
        SQLDMOObj_TransSubscription = 0x103000,
        SQLDMOObj_TransPullSubscription = 0x104000,
        SQLDMOObj_MergePublication = 0x105000,
        SQLDMOObj_MergeArticle = 0x106000,
        SQLDMOObj_MergeSubscription = 0x107000,
        SQLDMOObj_MergePullSubscription = 0x108000,
        SQLDMOObj_Replication = 0x109000,
        SQLDMOObj_Publisher = 0x10a000,
        SQLDMOObj_Subscriber = 0x10b000,
        SQLDMOObj_Distributor = 0x10c000,
        SQLDMOObj_ReplicationSecurity = 0x10d000,
        SQLDMOObj_DistributionPublisher = 0x10e000,
        SQLDMOObj_RegisteredSubscriber = 0x10f000,
        SQLDMOObj_ReplicationDatabase = 0x110000,
        SQLDMOObj_DistributionDatabase = 0x111000,
        SQLDMOObj_ReplicationTable = 0x112000,
        SQLDMOObj_ReplicationStoredProcedure = 0x113000,
        SQLDMOObj_DistributionPublication = 0x114000,
        SQLDMOObj_DistributionArticle = 0x115000,
        SQLDMOObj_DistributionSubscription = 0x116000,
        SQLDMOObj_MergeSubsetFilter = 0x117000,
        SQLDMOObj_MergeDynamicSnapshotJob = 0x118000,
        /// <summary>
        /// Codes from 0x201000 upward continue to 0x209000, then jump to 0x210000.
        /// </summary>
        SQLDMOObj_AlertSystem = 0x201000,
        SQLDMOObj_JobServer = 0x202000,
        SQLDMOObj_Alert = 0x203000,
        SQLDMOObj_Operator = 0x204000,
        SQLDMOObj_Job = 0x205000,
        SQLDMOObj_JobStep = 0x206000,
        SQLDMOObj_TargetServer = 0x207000,
        SQLDMOObj_TargetServerGroup = 0x208000,
        SQLDMOObj_Category = 0x209000,
        SQLDMOObj_Schedule = 0x210000,
        SQLDMOObj_JobFilter = 0x211000,
        SQLDMOObj_JobHistoryFilter = 0x212000,
        SQLDMOObj_JobSchedule = 0x213000,
        /// <summary>
        /// Last, 0x10000000, is above every other member, which makes it an upper bound for range
        /// checks.
        /// </summary>
        SQLDMOObj_Last = 0x10000000
    }
}
