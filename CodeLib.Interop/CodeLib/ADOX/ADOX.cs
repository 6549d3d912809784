/*
 * Declares a dispatch-only COM interface to an ADOX catalog, plus the object kinds that its owner
 * lookups accept. Each call is matched by its DispId and carries strings as BSTR.
 */
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CodeLib.ADOX
{
	[ComImport, TypeLibType((short)4288), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("00000603-0000-0010-8000-00AA006D2EA4"), DefaultMember("Tables")]
	public interface _Catalog
	{
		[DispId(6)]
		object Create([MarshalAs(UnmanagedType.BStr)] string ConnectString);

		[return: MarshalAs(UnmanagedType.BStr)]
		[DispId(7)]
		string GetObjectOwner([MarshalAs(UnmanagedType.BStr)] string ObjectName, ObjectTypeEnum ObjectType, object ObjectTypeId);

		[DispId(8)]
		void SetObjectOwner([MarshalAs(UnmanagedType.BStr)] string ObjectName, ObjectTypeEnum ObjectType, [MarshalAs(UnmanagedType.BStr)] string UserName, object ObjectTypeId);

		object ActiveConnection
		{
			[DispId(1)]
			get;
			[DispId(1)]
			set;
		}
	}
	[TypeLibType((short)0)]
	public enum ObjectTypeEnum
	{
		/// <summary>
		/// Only this member is negative; the others run from 1 to 5, and the ObjectTypeId argument
		/// is passed alongside the ObjectType.
		/// </summary>
		adPermObjProviderSpecific = -1,
		adPermObjTable = 1,
		adPermObjColumn = 2,
		adPermObjDatabase = 3,
		adPermObjProcedure = 4,
		adPermObjView = 5
	}
}
