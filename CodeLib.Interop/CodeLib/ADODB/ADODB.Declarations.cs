namespace CodeLib.ADODB
{
	using System;

	// ADO types that ADODB.cs, ADODB.RecordInterfaces.cs, AdoEnumsAndEvents.cs, the sink helpers
	// and CDO name but no file declared. Only the names are used (as parameter and member
	// types), so they carry no members.

	public enum EventStatusEnum { }
	public enum EventReasonEnum { }
	public enum LockTypeEnum { }
	public enum CursorTypeEnum { }
	public enum DataTypeEnum { }
	public enum ParameterDirectionEnum { }
	public enum ObjectStateEnum { }
	public enum PersistFormatEnum { }
	public enum PositionEnum { }
	public enum IsolationLevelEnum { }
	public enum CursorOptionEnum { }
	public enum EditModeEnum { }
	public enum MarshalOptionsEnum { }
	public enum LineSeparatorEnum { }
	public enum MoveRecordOptionsEnum { }
	public enum RecordTypeEnum { }
	public enum RecordCreateOptionsEnum { }
	public enum RecordOpenOptionsEnum { }

	public interface Error { }
	public interface Errors { }
	public interface Fields { }
	public interface Properties { }
	public interface Parameters { }

	// Named by RecordsetEvents_Event's ComEventInterface attribute; there is no COM source to
	// connect to on this machine, so nothing creates it.
	internal class RecordsetEvents_EventProvider { }
}
