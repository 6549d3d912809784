/*
 * Declares a COM-imported interface with one call that compacts a database. It is given a source
 * and a destination connection string, and both are marshalled as BSTRs.
 */
namespace CodeLib.JRO {


    [System.Runtime.InteropServices.GuidAttribute("9F63D980-FF25-11D1-BB6F-00C04FAE22DA")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4160)))]
    [System.Runtime.InteropServices.ComImportAttribute()]
    public interface IJetEngine {

        [System.Runtime.InteropServices.DispIdAttribute(1610743808)]
        void CompactDatabase([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string SourceConnection, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Destconnection);
    }
}
