using System;
using System.IO;
using System.Net.Sockets;
using System.Text;

namespace SharpDownload
{
	/// <summary>
	/// Base of the download protocol clients (HttpClient): holds the connection state, picks the
	/// client for a URL, runs a download asynchronously and reports its start and progress.
	/// </summary>
	public abstract class ProtocolClient
	{
		private const int BLOCK_SIZE = 8192;

		public enum DownloadResult { Finished, Paused, Error, Cancelled }

		public class DownloadStartedEventArgs : EventArgs { }

		public class DataReceivedEventArgs : EventArgs
		{
			private readonly long totalDataReceived;
			public DataReceivedEventArgs(long totalData) { totalDataReceived = totalData; }
			public long TotalDataReceived { get { return totalDataReceived; } }
		}

		public class ProtocolException : ApplicationException
		{
			public ProtocolException(string message) : base(message) { }
		}

		public delegate void DownloadStartedEventHandler(ProtocolClient sender, DownloadStartedEventArgs e);
		public delegate void DataReceivedEventHandler(ProtocolClient sender, DataReceivedEventArgs e);
		public delegate DownloadResult DownloadFileNameFileNameResumeOffsetStopAtFileSizeLastPartCallback(string remFileName, string locFileName, bool resume, long byteOffset, long byteStopDownload, long totalFileSize, bool isLastPart);

		public event DownloadStartedEventHandler DownloadStartedEvent;
		public event DataReceivedEventHandler DataReceivedEvent;

		protected Socket clientSocket;
		protected bool loggedin;
		protected int resultCode;
		protected string result;
		protected string message = string.Empty;
		protected string[] fullMessage;
		protected int bytes;
		protected byte[] buffer = new byte[BLOCK_SIZE];
		protected Encoding ASCII = Encoding.ASCII;
		protected int timeoutSeconds = 30;

		private string server = string.Empty;
		private int port;

		public string Server { get { return server; } set { server = value; } }
		public int Port { get { return port; } set { port = value; } }
		public bool IsLoggedIn { get { return loggedin; } }

		/// <summary>
		/// Makes the client for the URL's protocol, set to its server and port.
		/// </summary>
		public static ProtocolClient GetProtocolClient(DownloadInfo info)
		{
			ProtocolClient client;
			if (info.Protocol == "http://")
			{
				client = new HttpClient();
			}
			else
			{
				throw new ProtocolException("Protocol not supported: " + info.Protocol);
			}
			client.Server = info.ServerAddress;
			client.Port = info.Port;
			return client;
		}

		/// <summary>
		/// Runs Download on a pool thread; the callback gets this client as AsyncState and ends
		/// the call through the delegate it finds in the AsyncResult.
		/// </summary>
		public IAsyncResult BeginDownload(string remFileName, string locFileName, bool resume, long byteOffset, long byteStopDownload, long totalFileSize, bool isLastPart, AsyncCallback callback)
		{
			DownloadFileNameFileNameResumeOffsetStopAtFileSizeLastPartCallback download = new DownloadFileNameFileNameResumeOffsetStopAtFileSizeLastPartCallback(Download);
			return download.BeginInvoke(remFileName, locFileName, resume, byteOffset, byteStopDownload, totalFileSize, isLastPart, callback, this);
		}

		protected virtual void OnDownloadStartedEvent(DownloadStartedEventArgs e)
		{
			if (DownloadStartedEvent != null)
			{
				DownloadStartedEvent(this, e);
			}
		}

		protected virtual void OnDataReceivedEvent(DataReceivedEventArgs e)
		{
			if (DataReceivedEvent != null)
			{
				DataReceivedEvent(this, e);
			}
		}

		/// <summary>
		/// Opens a new connection to Server:Port; a receive waits at most timeoutSeconds.
		/// </summary>
		protected Socket createDataSocket()
		{
			Socket socket = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
			socket.ReceiveTimeout = timeoutSeconds * 1000;
			try
			{
				socket.Connect(server, port);
			}
			catch (SocketException ex)
			{
				socket.Close();
				throw new ProtocolException("Couldn't connect to " + server + ":" + port + ": " + ex.Message);
			}
			return socket;
		}

		/// <summary>
		/// Gives a fresh full-size receive buffer (the body copy may have replaced it).
		/// </summary>
		protected void ResetBuffer()
		{
			buffer = new byte[BLOCK_SIZE];
			bytes = 0;
		}

		/// <summary>
		/// Copies up to length bytes of the last received block (the first bytes of source),
		/// starting at offset; never past the bytes received.
		/// </summary>
		protected byte[] CopyToSmallArray(byte[] source, int length, int offset)
		{
			int count = Math.Max(0, Math.Min(length, bytes - offset));
			byte[] target = new byte[count];
			Array.Copy(source, offset, target, 0, count);
			return target;
		}

		protected byte[] CopyToSmallArray(byte[] source, int length)
		{
			return CopyToSmallArray(source, length, 0);
		}

		/// <summary>
		/// Opens the local file (named after the remote file when locFileName is empty) for
		/// writing, keeping what it holds so a download can resume.
		/// </summary>
		protected FileStream GetLocalFileStream(string locFileName, string remFileName)
		{
			if (locFileName == null || locFileName.Length == 0)
			{
				locFileName = remFileName.Substring(remFileName.LastIndexOf('/') + 1);
			}
			return new FileStream(locFileName, FileMode.OpenOrCreate, FileAccess.Write);
		}

		public abstract void Close();
		public abstract bool CanResume();
		public abstract bool CanResume(string remFileName);
		public abstract long GetFileSize(string fileName);
		public abstract void StopDownload();
		public abstract void Login();
		public abstract FileDownload.FileDownloadCommandEnum Command { get; set; }
		public abstract DownloadResult Download(string remFileName);
		public abstract DownloadResult Download(string remFileName, bool resume);
		public abstract DownloadResult Download(string remFileName, string locFileName);
		public abstract DownloadResult Download(string remFileName, string locFileName, bool resume);
		public abstract DownloadResult Download(string remFileName, string locFileName, bool resume, long byteOffset);
		public abstract DownloadResult Download(string remFileName, string locFileName, bool resume, long byteOffset, long byteStopDownload);
		public abstract DownloadResult Download(string remFileName, string locFileName, bool resume, long byteOffset, long byteStopDownload, long totalFileSize);
		public abstract DownloadResult Download(string remFileName, string locFileName, bool resume, long byteOffset, long byteStopDownload, long totalFileSize, bool isLastPart);
	}
}
