/*
 * Declares three dispatch-only COM interfaces over ADO record, recordset and stream objects. Every
 * call goes through IDispatch and is matched by its DispId, so the DispId, not the member's name
 * or position, picks what the component runs. Strings cross as BSTR and flags as VARIANT_BOOL. The
 * interfaces hand objects to each other: _Record.GetChildren yields a _Recordset, and
 * _Stream.CopyTo takes another _Stream as its target.
 */
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace CodeLib.ADODB
{
	/// <summary>
	/// DefaultMember("Fields") lets late-bound callers index a record directly and reach its Fields
	/// collection, which is the DispId 0 member.
	/// </summary>
	[ComImport, TypeLibType((short)4176), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), DefaultMember("Fields"), Guid("00000562-0000-0010-8000-00AA006D2EA4")]
	public interface _Record
	{
		/// <summary>
		/// Async crosses as VARIANT_BOOL, and the result comes back as a BSTR converted to a .NET
		/// string.
		/// </summary>
		[return: MarshalAs(UnmanagedType.BStr)]
		[DispId(6)]
		string MoveRecord([MarshalAs(UnmanagedType.BStr)] string Source, [MarshalAs(UnmanagedType.BStr)] string Destination, [MarshalAs(UnmanagedType.BStr)] string UserName, [MarshalAs(UnmanagedType.BStr)] string Password, MoveRecordOptionsEnum Options, [MarshalAs(UnmanagedType.VariantBool)] bool Async);

		[return: MarshalAs(UnmanagedType.BStr)]
		[DispId(7)]
		string CopyRecord([MarshalAs(UnmanagedType.BStr)] string Source, [MarshalAs(UnmanagedType.BStr)] string Destination, [MarshalAs(UnmanagedType.BStr)] string UserName, [MarshalAs(UnmanagedType.BStr)] string Password, CopyRecordOptionsEnum Options, [MarshalAs(UnmanagedType.VariantBool)] bool Async);

		[DispId(8)]
		void DeleteRecord([MarshalAs(UnmanagedType.BStr)] string Source, [MarshalAs(UnmanagedType.VariantBool)] bool Async);

		/// <summary>
		/// Source and ActiveConnection are VARIANTs, so each can carry a string or an object.
		/// Unlike _Recordset.Open, nothing here is optional, so callers must pass every argument,
		/// for example Type.Missing for an unused object.
		/// </summary>
		[DispId(9)]
		void Open(object Source, object ActiveConnection, ConnectModeEnum Mode, RecordCreateOptionsEnum CreateOptions, RecordOpenOptionsEnum Options, [MarshalAs(UnmanagedType.BStr)] string UserName, [MarshalAs(UnmanagedType.BStr)] string Password);

		[DispId(10)]
		void Close();

		/// <summary>
		/// This is the link from a single record to a _Recordset over its children, so results flow
		/// from this interface into the next one.
		/// </summary>
		[DispId(12)]
		_Recordset GetChildren();

		[DispId(13)]
		void Cancel();

		/// <summary>
		/// This is typed object so the VARIANT can hold either a connection string or a connection
		/// object.
		/// </summary>
		object ActiveConnection
		{
			[DispId(1)]
			get;
			[DispId(1)]
			set;
		}

		/// <summary>
		/// This shares DispId 0 with the DefaultMember, so reading the record's default value
		/// returns this collection.
		/// </summary>
		Fields Fields
		{
			[DispId(0)]
			get;
		}

		ConnectModeEnum Mode
		{
			[DispId(4)]
			get;
			[DispId(4)]
			set;
		}

		string ParentURL
		{
			[DispId(5)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		Properties Properties
		{
			[DispId(500)]
			get;
		}

		RecordTypeEnum RecordType
		{
			[DispId(11)]
			get;
		}

		object Source
		{
			[DispId(3)]
			get;
			[DispId(3)]
			set;
		}

		/// <summary>
		/// The state is exposed as ObjectStateEnum here, while _Recordset.State returns a plain int
		/// that callers must cast themselves.
		/// </summary>
		ObjectStateEnum State
		{
			[DispId(2)]
			get;
		}
	}
	/// <summary>
	/// Like _Record, the default member is Fields, so an indexed read on a recordset resolves to
	/// the current row's fields.
	/// </summary>
	[ComImport, TypeLibType((short)4288), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), DefaultMember("Fields"), Guid("00000556-0000-0010-8000-00AA006D2EA4")]
	public interface _Recordset
	{
		/// <summary>
		/// Both arguments are VARIANTs, so a single field name and value, matching arrays, or
		/// missing values can all be passed.
		/// </summary>
		[DispId(1012)]
		void AddNew(object FieldList, object Values);

		[DispId(1013)]
		void CancelUpdate();

		[DispId(1014)]
		void Close();

		[DispId(1015)]
		void Delete(AffectEnum AffectRecords);

		/// <summary>
		/// The result is a raw VARIANT, so the caller has to cast it to the array shape the
		/// component returns.
		/// </summary>
		[DispId(1016)]
		object GetRows(int Rows, object Start, object Fields);

		[DispId(1017)]
		void Move(int NumRecords, object Start);

		[DispId(1018)]
		void MoveNext();

		[DispId(1019)]
		void MovePrevious();

		[DispId(1020)]
		void MoveFirst();

		[DispId(1021)]
		void MoveLast();

		/// <summary>
		/// Every argument is optional. Omitted objects arrive as missing and omitted enums and ints
		/// as -1 (unspecified), so the component falls back to Source, ActiveConnection, CursorType
		/// and LockType already set on the recordset.
		/// </summary>
		[DispId(1022)]
		void Open([Optional] object Source, [Optional] object ActiveConnection, CursorTypeEnum CursorType = (CursorTypeEnum)(-1), LockTypeEnum LockType = (LockTypeEnum)(-1), int Options = -1);

		[DispId(1023)]
		void Requery(int Options);

		/// <summary>
		/// _xResync, _xClone and _xSave carry DispIds far from those of Resync (1024), Clone (1034)
		/// and Save (1057). Each of these pairs therefore reaches two different dispatch members
		/// despite the similar names.
		/// </summary>
		[DispId(1610809378)]
		void _xResync(AffectEnum AffectRecords);

		/// <summary>
		/// When the optional object arguments are omitted, they arrive as missing, and the
		/// component writes the pending edits made through Fields.
		/// </summary>
		[DispId(1025)]
		void Update([Optional] object Fields, [Optional] object Values);

		[DispId(1610809392)]
		_Recordset _xClone();

		[DispId(1035)]
		void UpdateBatch(AffectEnum AffectRecords);

		[DispId(1049)]
		void CancelBatch(AffectEnum AffectRecords);

		/// <summary>
		/// RecordsAffected is an out VARIANT that the component fills in. The caller receives it as
		/// a boxed value alongside the next _Recordset.
		/// </summary>
		[DispId(1052)]
		_Recordset NextRecordset(out object RecordsAffected);

		[DispId(1036)]
		[return: MarshalAs(UnmanagedType.VariantBool)]
		bool Supports(CursorOptionEnum CursorOptions);

		/// <summary>
		/// Both Collect overloads use DispId -8. The one-argument form reads by Index, and the
		/// two-argument form passes a value to the same member, so only the argument count tells
		/// them apart.
		/// </summary>
		[DispId(-8)]
		object Collect(object Index);

		[DispId(-8)]
		void Collect(object Index, object value);

		[DispId(1058)]
		void Find([MarshalAs(UnmanagedType.BStr)] string Criteria, int SkipRecords, SearchDirectionEnum SearchDirection, object Start);

		[DispId(1055)]
		void Cancel();

		[DispId(1610874883)]
		void _xSave([MarshalAs(UnmanagedType.BStr)] string FileName, PersistFormatEnum PersistFormat);

		/// <summary>
		/// The parameter names keep the spelling "Delimeter". All three string arguments cross as
		/// BSTR.
		/// </summary>
		[DispId(1062)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string GetString(StringFormatEnum StringFormat, int NumRows, [MarshalAs(UnmanagedType.BStr)] string ColumnDelimeter, [MarshalAs(UnmanagedType.BStr)] string RowDelimeter, [MarshalAs(UnmanagedType.BStr)] string NullExpr);

		/// <summary>
		/// Bookmarks are opaque VARIANTs, normally values read earlier from the Bookmark property.
		/// </summary>
		[DispId(1065)]
		CompareEnum CompareBookmarks(object Bookmark1, object Bookmark2);

		[DispId(1034)]
		_Recordset Clone(LockTypeEnum LockType);

		[DispId(1024)]
		void Resync(AffectEnum AffectRecords, ResyncEnum ResyncValues);

		[DispId(1066)]
		void Seek(object KeyValues, SeekEnum SeekOption);

		[DispId(1057)]
		void Save(object Destination, PersistFormatEnum PersistFormat);

		/// <summary>
		/// AbsolutePage and AbsolutePosition are typed as PositionEnum rather than int, so a plain
		/// page or row number has to be cast to the enum before it is set.
		/// </summary>
		PositionEnum AbsolutePage
		{
			[DispId(1047)]
			get;
			[DispId(1047)]
			set;
		}

		PositionEnum AbsolutePosition
		{
			[DispId(1000)]
			get;
			[DispId(1000)]
			set;
		}

		object ActiveCommand
		{
			[DispId(1061)]
			[return: MarshalAs(UnmanagedType.IDispatch)]
			get;
		}

		object ActiveConnection
		{
			[DispId(1001)]
			get;
			[DispId(1001)]
			set;
		}

		/// <summary>
		/// The VARIANT_BOOL returned by the component is turned into a .NET bool. BOF and EOF are
		/// read the same way.
		/// </summary>
		bool BOF
		{
			[DispId(1002)]
			[return: MarshalAs(UnmanagedType.VariantBool)]
			get;
		}

		object Bookmark
		{
			[DispId(1003)]
			get;
			[DispId(1003)]
			set;
		}

		int CacheSize
		{
			[DispId(1004)]
			get;
			[DispId(1004)]
			set;
		}

		CursorLocationEnum CursorLocation
		{
			[DispId(1051)]
			get;
			[DispId(1051)]
			set;
		}

		CursorTypeEnum CursorType
		{
			[DispId(1005)]
			get;
			[DispId(1005)]
			set;
		}

		string DataMember
		{
			[DispId(1064)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(1064)]
			set;
		}

		/// <summary>
		/// The getter is marshalled as IUnknown, whereas ActiveCommand comes back as IDispatch, so
		/// the two objects arrive through different interfaces.
		/// </summary>
		object DataSource
		{
			[DispId(1056)]
			[return: MarshalAs(UnmanagedType.IUnknown)]
			get;
			[DispId(1056)]
			set;
		}

		EditModeEnum EditMode
		{
			[DispId(1026)]
			get;
		}

		bool EOF
		{
			[DispId(1006)]
			[return: MarshalAs(UnmanagedType.VariantBool)]
			get;
		}

		Fields Fields
		{
			[DispId(0)]
			get;
		}

		object Filter
		{
			[DispId(1030)]
			get;
			[DispId(1030)]
			set;
		}

		string Index
		{
			[DispId(1067)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(1067)]
			set;
		}

		LockTypeEnum LockType
		{
			[DispId(1008)]
			get;
			[DispId(1008)]
			set;
		}

		MarshalOptionsEnum MarshalOptions
		{
			[DispId(1053)]
			get;
			[DispId(1053)]
			set;
		}

		int MaxRecords
		{
			[DispId(1009)]
			get;
			[DispId(1009)]
			set;
		}

		int PageCount
		{
			[DispId(1050)]
			get;
		}

		int PageSize
		{
			[DispId(1048)]
			get;
			[DispId(1048)]
			set;
		}

		Properties Properties
		{
			[DispId(500)]
			get;
		}

		int RecordCount
		{
			[DispId(1010)]
			get;
		}

		string Sort
		{
			[DispId(1031)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(1031)]
			set;
		}

		object Source
		{
			[DispId(1011)]
			get;
			[DispId(1011)]
			set;
		}

		/// <summary>
		/// State and Status are returned as raw ints rather than enums.
		/// </summary>
		int State
		{
			[DispId(1054)]
			get;
		}

		int Status
		{
			[DispId(1029)]
			get;
		}

		bool StayInSync
		{
			[DispId(1063)]
			[return: MarshalAs(UnmanagedType.VariantBool)]
			get;
			[DispId(1063)]
			set;
		}
	}
	/// <summary>
	/// Unlike the other two interfaces, this one has no DefaultMember, so every member must be
	/// named explicitly.
	/// </summary>
	[ComImport, TypeLibType((short)4176), Guid("00000565-0000-0010-8000-00AA006D2EA4"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface _Stream
	{
		/// <summary>
		/// Read returns a VARIANT, so callers cast it to the byte array they expect. Write likewise
		/// takes its Buffer as an object.
		/// </summary>
		[DispId(9)]
		object Read(int NumBytes);

		[DispId(10)]
		void Open(object Source, ConnectModeEnum Mode, StreamOpenOptionsEnum Options, [MarshalAs(UnmanagedType.BStr)] string UserName, [MarshalAs(UnmanagedType.BStr)] string Password);

		[DispId(11)]
		void Close();

		[DispId(12)]
		void SkipLine();

		[DispId(13)]
		void Write(object Buffer);

		[DispId(14)]
		void SetEOS();

		/// <summary>
		/// The destination is another _Stream, which lets content be copied between two stream
		/// objects without going through .NET buffers.
		/// </summary>
		[DispId(15)]
		void CopyTo(_Stream DestStream, int CharNumber);

		[DispId(16)]
		void Flush();

		[DispId(17)]
		void SaveToFile([MarshalAs(UnmanagedType.BStr)] string FileName, SaveOptionsEnum Options);

		[DispId(18)]
		void LoadFromFile([MarshalAs(UnmanagedType.BStr)] string FileName);

		/// <summary>
		/// ReadText and WriteText move text as BSTR strings; how bytes become characters is left to
		/// the component's Charset.
		/// </summary>
		[return: MarshalAs(UnmanagedType.BStr)]
		[DispId(19)]
		string ReadText(int NumChars);

		[DispId(20)]
		void WriteText([MarshalAs(UnmanagedType.BStr)] string Data, StreamWriteEnum Options);

		[DispId(21)]
		void Cancel();

		string Charset
		{
			[DispId(8)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(8)]
			set;
		}

		bool EOS
		{
			[DispId(2)]
			[return: MarshalAs(UnmanagedType.VariantBool)]
			get;
		}

		LineSeparatorEnum LineSeparator
		{
			[DispId(5)]
			get;
			[DispId(5)]
			set;
		}

		ConnectModeEnum Mode
		{
			[DispId(7)]
			get;
			[DispId(7)]
			set;
		}

		/// <summary>
		/// Position and Size are 32-bit ints, so offsets beyond int.MaxValue cannot be expressed
		/// through this interface.
		/// </summary>
		int Position
		{
			[DispId(3)]
			get;
			[DispId(3)]
			set;
		}

		int Size
		{
			[DispId(1)]
			get;
		}

		ObjectStateEnum State
		{
			[DispId(6)]
			get;
		}

		StreamTypeEnum Type
		{
			[DispId(4)]
			get;
			[DispId(4)]
			set;
		}
	}
}
