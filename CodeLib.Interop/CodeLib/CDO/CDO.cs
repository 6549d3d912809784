/*
 * Declares dispatch-only COM interfaces over CDO message body parts, their collection and their
 * configuration, plus four enums. Body parts form a tree: IBodyPart.BodyParts returns an
 * IBodyParts collection, each of whose items is again an IBodyPart, and Parent leads back up.
 * Content and fields are exposed through the ADODB interfaces, so data moves from the CDO objects
 * into _Stream and Fields.
 */
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CodeLib.CDO
{
	[ComImport, Guid("CD000021-8B95-11D1-82DB-00C04FB1625D"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType((short)4288)]
	public interface IBodyPart
	{
		/// <summary>
		/// The new part is returned as an IBodyPart, so nested parts can be added by chaining calls
		/// on the result.
		/// </summary>
		[DispId(250)]
		IBodyPart AddBodyPart(int Index);
		[DispId(251)]
		void SaveToFile([MarshalAs(UnmanagedType.BStr)] string FileName);
		/// <summary>
		/// The encoded, decoded and raw content streams all come back as ADODB._Stream, so reading
		/// them uses the stream interface's Read and ReadText.
		/// </summary>
		[DispId(252)]
		ADODB._Stream GetEncodedContentStream();
		[DispId(253)]
		ADODB._Stream GetDecodedContentStream();
		[DispId(254)]
		ADODB._Stream GetStream();
		[return: MarshalAs(UnmanagedType.BStr)]
		[DispId(255)]
		string GetFieldParameter([MarshalAs(UnmanagedType.BStr)] string FieldName, [MarshalAs(UnmanagedType.BStr)] string Parameter);
		[DispId(160)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object GetInterface([MarshalAs(UnmanagedType.BStr)] string Interface);
		IBodyParts BodyParts
		{
			[DispId(200)]
			get;
		}
		string Charset
		{
			[DispId(204)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(204)]
			set;
		}
		string ContentClass
		{
			[DispId(208)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(208)]
			set;
		}
		string ContentClassName
		{
			[DispId(209)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(209)]
			set;
		}
		string ContentMediaType
		{
			[DispId(202)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(202)]
			set;
		}
		string ContentTransferEncoding
		{
			[DispId(201)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(201)]
			set;
		}
		IDataSource DataSource
		{
			[DispId(207)]
			get;
		}
		ADODB.Fields Fields
		{
			[DispId(203)]
			get;
		}
		string FileName
		{
			[DispId(205)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}
		IBodyPart Parent
		{
			[DispId(210)]
			get;
		}
	}
	/// <summary>
	/// Deriving from IEnumerable, together with _NewEnum at DispId -4, lets foreach walk the parts
	/// through the component's enumerator. Item is the DispId 0 default member.
	/// </summary>
	[ComImport, Guid("CD000023-8B95-11D1-82DB-00C04FB1625D"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType((short)4288), DefaultMember("Item")]
	public interface IBodyParts : IEnumerable
	{
		[DispId(0)]
		IBodyPart Item(int Index);
		[DispId(2)]
		void Delete(object varBP);
		[DispId(3)]
		void DeleteAll();
		[DispId(4)]
		IBodyPart Add(int Index);
		object _NewEnum
		{
			[DispId(-4)]
			[return: MarshalAs(UnmanagedType.IUnknown)]
			get;
		}
		int Count
		{
			[DispId(1)]
			get;
		}
	}
	/// <summary>
	/// Fields is the default member, so indexing a configuration reaches its settings collection.
	/// </summary>
	[ComImport, Guid("CD000022-8B95-11D1-82DB-00C04FB1625D"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType((short)4288), DefaultMember("Fields")]
	public interface IConfiguration
	{
		[DispId(50)]
		void Load(CdoConfigSource LoadFrom, [MarshalAs(UnmanagedType.BStr)] string URL);
		[DispId(160)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object GetInterface([MarshalAs(UnmanagedType.BStr)] string Interface);
		ADODB.Fields Fields
		{
			[DispId(0)]
			get;
		}
	}
	[TypeLibType((short)0)]
	public enum CdoConfigSource
	{
		cdoDefaults = -1,
		cdoIIS = 1,
		cdoOutlookExpress = 2
	}
	[TypeLibType((short)0)]
	public enum CdoDSNOptions
	{
		/// <summary>
		/// The first two members take implicit values 0 and 1. The rest are bit flags, and
		/// cdoDSNSuccessFailOrDelay is 14, which is 2 | 4 | 8.
		/// </summary>
		cdoDSNDefault,
		cdoDSNNever,
		cdoDSNFailure = 2,
		cdoDSNSuccess = 4,
		cdoDSNDelay = 8,
		cdoDSNSuccessFailOrDelay = 14
	}
	[TypeLibType((short)0)]
	public enum CdoMHTMLFlags
	{
		cdoSuppressNone,
		cdoSuppressImages = 1,
		cdoSuppressBGSounds = 2,
		cdoSuppressFrames = 4,
		cdoSuppressObjects = 8,
		cdoSuppressStyleSheets = 0x10,
		/// <summary>
		/// 0x1f equals 1 | 2 | 4 | 8 | 0x10, which combines every suppress flag above it.
		/// </summary>
		cdoSuppressAll = 0x1f
	}
	[TypeLibType((short)0)]
	public enum CdoReferenceType
	{
		/// <summary>
		/// This member takes the implicit value 0.
		/// </summary>
		cdoRefTypeId,
		cdoRefTypeLocation = 1
	}
}
