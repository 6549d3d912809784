// Stand-in for the ADODB.Stream coclass: a byte stream in memory that CDO.Message fills and
// SaveToFile writes out. Only the members the program calls do work.
using System;
using System.IO;

namespace CodeLib.ADODB
{
	public class Stream : _Stream
	{
		private byte[] data;

		/// <summary>
		/// The stream starts open with its bytes; an ADODB.Stream starts closed until Open is
		/// called.
		/// </summary>
		public Stream(byte[] content) { data = content; }

		/// <summary>Writes the stream's bytes to FileName; adSaveCreateNotExist fails on an existing file.</summary>
		public void SaveToFile(string FileName, SaveOptionsEnum Options = SaveOptionsEnum.adSaveCreateNotExist)
		{
			if (data == null) throw new InvalidOperationException("The stream is closed.");
			using (FileStream file = new FileStream(FileName, Options == SaveOptionsEnum.adSaveCreateOverWrite ? FileMode.Create : FileMode.CreateNew, FileAccess.Write))
			{
				file.Write(data, 0, data.Length);
			}
		}

		public void Close() { data = null; }

		public int Size { get { return data == null ? 0 : data.Length; } }

		/// <summary>
		/// Read and the members below throw NotSupportedException in this stub, while ADODB.Stream
		/// supports them on an open stream.
		/// </summary>
		public object Read(int NumBytes) { throw new NotSupportedException(); }
		public void Open(object Source, ConnectModeEnum Mode, StreamOpenOptionsEnum Options, string UserName, string Password) { throw new NotSupportedException(); }
		public void SkipLine() { throw new NotSupportedException(); }
		public void Write(object Buffer) { throw new NotSupportedException(); }
		public void SetEOS() { throw new NotSupportedException(); }
		public void CopyTo(_Stream DestStream, int CharNumber) { throw new NotSupportedException(); }
		public void Flush() { }
		public void LoadFromFile(string FileName) { throw new NotSupportedException(); }
		public string ReadText(int NumChars) { throw new NotSupportedException(); }
		public void WriteText(string Data, StreamWriteEnum Options) { throw new NotSupportedException(); }
		public void Cancel() { throw new NotSupportedException(); }
		public string Charset { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public bool EOS { get { throw new NotSupportedException(); } }
		public LineSeparatorEnum LineSeparator { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public ConnectModeEnum Mode { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public int Position { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public ObjectStateEnum State { get { throw new NotSupportedException(); } }
		public StreamTypeEnum Type { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
	}
}
