using System;
using System.Runtime.Remoting.Messaging;

namespace SharpDownload
{
	/// <summary>
	/// A single byte range of a file download, fetched by its own protocol client.
	/// </summary>
	public class FilePart
	{
		/// <summary>
		/// Constant representing the name of this module.
		/// </summary>
		private const string MODULE_NAME = "FilePart";

		/// <summary>Enumeration for the status of the part download</summary>
		public enum PartDownloadStatusEnum
		{
			/// <summary>Status is still initialising</summary>
			Initialising = 0,
			/// <summary>Status is initialised</summary>
			Initialised = 1,
			/// <summary>Status is logging in to the remote server</summary>
			LoggingIn = 2,
			/// <summary>Status is successfully logged in the remote server</summary>
			LoggedIn = 3,
			/// <summary>Status is currently receiving file data</summary>
			ReceivingFile = 4,
			/// <summary>Status is that the file has been received</summary>
			FileReceived = 5,
			/// <summary>Status is closing down the connection</summary>
			Closing = 6,
			/// <summary>Status is connection is closed (all parts complete)</summary>
			Closed = 7
		};

		private string sourceFile;
		private string destinationFile;
		private long byteOffset;
		private long partSize;
		private long bytesDownloaded;
		private int partNumber;
		private bool downloadComplete = false;
		private bool isLastPart = false;
		private FileDownload.FileDownloadCommandEnum command = FileDownload.FileDownloadCommandEnum.NoCommand;
		private ProtocolClient protocolClient = null;

		/// <summary>
		/// File part constructor
		/// </summary>
		/// <param name="PartNumber">Number of the file part</param>
		public FilePart(int PartNumber)
		{
			partNumber = PartNumber;
		}

		#region Parameters
		/// <summary>
		/// Gets/sets the byte offset from which to download.
		/// </summary>
		/// <remarks>This is so you can download the file in chunks, a different
		/// byte offset for each file part and combine the downloaded chunks together.
		/// </remarks>
		public long ByteOffset
		{	
			get
			{
				return byteOffset;
			}
			set
			{
				byteOffset = value;
			}
		}

		/// <summary>
		/// Sets the file part size in bytes
		/// </summary>
		public long PartSize
		{
			get
			{
				return partSize;
			}
			set
			{
				partSize = value;
			}
		}

		/// <summary>
		/// Returns the number of bytes that have been downloaded
		/// </summary>
		public long BytesDownloaded
		{
			get
			{
				return bytesDownloaded;
			}
			set
			{
				bytesDownloaded = value;
			}
		}

		/// <summary>
		/// Gets the protocol client for this file part.
		/// </summary>
		/// <value>
		/// The protocol client used to download the file part.  Where this value equals
		/// <c>null</c>, the protocol client has not been created and initialised yet.
		/// </value>
		public ProtocolClient ProtocolClient
		{
			get { return protocolClient; }
		}

		/// <summary>
		/// Gets/sets the source file to copy from
		/// </summary>
		/// <remarks>
		/// It should be in the form of /path/to/file.without.http://. unless the downloads
		/// are forced to go through a HTTP proxy.
		/// </remarks>
		public string SourceFile
		{
			set
			{
				sourceFile = value;
			}
			get
			{
				return sourceFile;
			}
		}

		/// <summary>
		/// gets/sets the destination file to copy to
		/// </summary>
		public string DestinationFile
		{
			set
			{
				destinationFile = value;
			}
			get
			{
				return destinationFile;
			}
		}

		/// <summary>
		/// Number of the file part.
		/// </summary>
		public int PartNumber
		{
			set
			{
				partNumber = value;
			}
			get
			{
				return partNumber;
			}
		}

		/// <summary>
		/// Returns whether or not this file part has finished downloading
		/// </summary>
		public bool IsDownloadComplete
		{
			get
			{
				return downloadComplete;
			}
		}

		/// <summary>
		/// Get/sets whether or not this file part is the last file part to be downloaded.
		/// </summary>
		public bool IsLastPart
		{
			get
			{
				return isLastPart;
			}
			set
			{
				isLastPart = value;
			}
		}

		/// <summary>
		/// Gets/sets the command for the file download.  Normally this should be set to
		/// <c>NoCommand</c> during normal operation.  It can be possible to <c>Pause</c> the
		/// download or <c>Stop</c> the download dead.
		/// </summary>
		public FileDownload.FileDownloadCommandEnum Command
		{
			get
			{
				return command;
			}
			// A command set before AsyncDownload is stored only here; the new protocol client is
			// not given it when it is created.
			set
			{
				command = value;

				// If the protocol client has been created, we need to change its
				// command too.
				if (protocolClient != null)
				{
					protocolClient.Command = value;
				}
			}
		}
		#endregion

		#region Async Functions
		/// <summary>
		/// Actually start the ansynchronous download for this file part.
		/// </summary>
		/// <param name="downloadInfo">DownloadInfo instance containing the username, password, hostname etc for the remote server.</param>
		/// <returns>Always true once the download has been started.</returns>
		public bool AsyncDownload(DownloadInfo downloadInfo)
		{
			// Each part gets its own protocol client, and a Command set later is forwarded to it
			// through the Command setter.
			protocolClient = SharpDownload.ProtocolClient.GetProtocolClient(downloadInfo);

			protocolClient.DownloadStartedEvent += new ProtocolClient.DownloadStartedEventHandler(PartDownloadStarted);
			protocolClient.DataReceivedEvent += new ProtocolClient.DataReceivedEventHandler(PartDataReceived);

			// PartSize is passed twice, for the stop-at position and for the size. The finish
			// callback runs on a thread-pool thread once the download delegate returns.
			protocolClient.BeginDownload(SourceFile, DestinationFile, downloadInfo.ResumeSupported, 
				ByteOffset, PartSize, PartSize, IsLastPart, new AsyncCallback(PartDownloadFinished));
			
			return true;
		}

		#region Event Args

		/// <summary>
		/// Class providing the event arguments for the <c>PartDownloadStarted</c>
		/// event.
		/// </summary>
		public class PartDownloadStartedEventArgs : EventArgs
		{
			private readonly int partNumber;

			/// <summary>
			/// Constructor for the event argument object which provides data about the
			/// <c>PartDownloadStarted</c> event.
			/// </summary>
			/// <param name="PartNumber">The file part number that has started download</param>
			public PartDownloadStartedEventArgs(int PartNumber)
			{
				partNumber = PartNumber;
			}
				
			/// <summary>
			/// Property to return the file part number for the event.
			/// </summary>
			public int PartNumber
			{
				get 
				{
					return partNumber;
				}
			}
		}
		// Event delegate for the <c>PartDownloadStarted</c> event.
		public delegate void PartDownloadStartedEventHandler(FilePart sender, PartDownloadStartedEventArgs e);

		/// <summary>
		/// Class providing the event arguments for the <c>PartDownloadStatus</c> event.
		/// </summary>
		public class PartDownloadStatusEventArgs : EventArgs
		{
			private PartDownloadStatusEnum partDownloadStatus;

			/// <summary>
			/// Constructor for the event argument object which provides data about the
			/// <c>PartDownloadStatus</c> event.
			/// </summary>
			public PartDownloadStatusEventArgs(PartDownloadStatusEnum currentPartDownloadStatus)
			{
				partDownloadStatus = currentPartDownloadStatus;
			}

				
			/// <summary>
			/// Property to return the current <c>PartDownloadStatus</c> for the event.
			/// </summary>
			public PartDownloadStatusEnum PartDownloadStatus
			{
				get 
				{
					return partDownloadStatus;
				}
			}
		}
		// Event delegate for the <c>PartDownloadStatus</c> event.
		public delegate void PartDownloadStatusEventHandler(FilePart sender, PartDownloadStatusEventArgs e);
		

		/// <summary>
		/// Class providing the event arguments for the <c>PartDataReceived</c> event.
		/// </summary>
		public class PartDataReceivedEventArgs : EventArgs
		{
			private readonly long totalPartDataReceived;

			/// <summary>
			/// Constructor for the event argument object which provides data about the
			/// <c>PartDataReceived</c> event.
			/// </summary>
			/// <param name="totalPartData">The total number of bytes downloaded for the file part to date.</param>
			public PartDataReceivedEventArgs(long totalPartData)
			{
				totalPartDataReceived = totalPartData;
			}
		
			/// <summary>
			/// Property to return the total data received for the file part.
			/// </summary>
			public long TotalDataReceived
			{
				get
				{
					return totalPartDataReceived;
				}
			}
		}
		public delegate void PartDataReceivedEventHandler(FilePart sender, PartDataReceivedEventArgs e);

		/// <summary>
		/// Class providing the event arguments for the <c>PartDownloadStopped</c> event.
		/// </summary>
		public class PartDownloadStoppedEventArgs : EventArgs
		{
			private ProtocolClient.DownloadResult downloadResult;

			/// <summary>
			/// Constructor for the event argument object which provides data about the
			/// <c>PartDownloadStopped</c> event.
			/// </summary>
			public PartDownloadStoppedEventArgs(ProtocolClient.DownloadResult Result)
			{
				downloadResult = Result;
			}
				
			/// <summary>
			/// Property to return the result of the file part download.  Contains
			/// information about why the download stopped.
			/// </summary>
			public ProtocolClient.DownloadResult Result
			{
				get 
				{
					return downloadResult;
				}
			}
		}
		// Event delegate for the <c>PartDownloadStopped</c> event.
		public delegate void PartDownloadStoppedEventHandler(FilePart sender, PartDownloadStoppedEventArgs e);

		/// <summary>
		/// Class providing the event arguments for the <c>PartDownloadFinished</c> event.
		/// </summary>
		public class PartDownloadFinishedEventArgs : EventArgs
		{
		}
		// Event delegate for the <c>PartDownloadFinished</c> event.
		public delegate void PartDownloadFinishedEventHandler(FilePart sender, PartDownloadFinishedEventArgs e);
		#endregion

		private void PartDownloadStarted(ProtocolClient sender, ProtocolClient.DownloadStartedEventArgs e)
		{
			try
			{
				OnPartDownloadStartedEvent(new PartDownloadStartedEventArgs(PartNumber));
			}
			catch (Exception) {}			
		}

		private void PartDataReceived(ProtocolClient sender, ProtocolClient.DataReceivedEventArgs e)
		{
			try
			{
				// The client reports a running total for the part, not the size of each chunk, so
				// the value is assigned rather than added.
				BytesDownloaded = e.TotalDataReceived;
				OnPartDataReceivedEvent(new PartDataReceivedEventArgs(BytesDownloaded));
			}
			catch (Exception) {}			
		}

		/// <summary>
		/// AsyncState is expected to hold the protocol client, and AsyncDelegate must be the
		/// download delegate type, or the cast throws and the part is reported as stopped with an error.
		/// </summary>
		private void PartDownloadFinished(IAsyncResult result)
		{
			ProtocolClient.DownloadResult ret = ProtocolClient.DownloadResult.Error;
			try
			{
				// Get hold of the download delegate and call its EndInvoke method to
				// obtain the download result. This indicates if the transfer was
				// successful or not.
				AsyncResult myResult = (AsyncResult)result;

				ProtocolClient.DownloadFileNameFileNameResumeOffsetStopAtFileSizeLastPartCallback dele = 
					(ProtocolClient.DownloadFileNameFileNameResumeOffsetStopAtFileSizeLastPartCallback)myResult.AsyncDelegate;
				
				// Next we call the end invoke to
				// get the return value of the delegate.
				ret = dele.EndInvoke(myResult);
			}
			catch (Exception) {}

			try
			{
				// Next we close the client.
				ProtocolClient client = (ProtocolClient)result.AsyncState;

				// Close the protocol client
				if (client != null)
				{
					client.Close();
				}

				client = null;
			}
			catch (Exception) {}

			try
			{

				// Only Finished marks the part complete. Error, Cancelled and Paused all raise the
				// stopped event with the result attached, and any other value raises no event.
				switch (ret) 
				{
					case ProtocolClient.DownloadResult.Finished:
						downloadComplete = true;
						OnPartDownloadFinishedEvent(new PartDownloadFinishedEventArgs());
						break;
					case ProtocolClient.DownloadResult.Error:
						downloadComplete = false;
						OnPartDownloadStoppedEvent(new PartDownloadStoppedEventArgs(ret));
						break;
					case ProtocolClient.DownloadResult.Cancelled:
						downloadComplete = false;
						OnPartDownloadStoppedEvent(new PartDownloadStoppedEventArgs(ret));
						break;
					case ProtocolClient.DownloadResult.Paused:
						downloadComplete = false;
						OnPartDownloadStoppedEvent(new PartDownloadStoppedEventArgs(ret));
						break;
				}
			}
			catch (Exception) {}			
		}		
		#endregion

		#region Download Progress Events
		/// <summary>
		/// Event that is raised when the download starts.
		/// </summary>
		public event PartDownloadStartedEventHandler PartDownloadStartedEvent = null;
			
		protected virtual void OnPartDownloadStartedEvent(PartDownloadStartedEventArgs e)
		{
			if (PartDownloadStartedEvent != null)
			{
				PartDownloadStartedEvent(this, e);        
			}
		}

		/// <summary>
		/// Event that is raised when the download status is updated.
		/// </summary>
		public event PartDownloadStatusEventHandler PartDownloadStatusEvent = null;
			
		protected virtual void OnPartDownloadStatusEvent(PartDownloadStatusEventArgs e)
		{
			if (PartDownloadStatusEvent != null)
			{
				PartDownloadStatusEvent(this, e);        
			}
		}

		/// <summary>
		/// Event that is raised when data has been received.
		/// </summary>
		public event PartDataReceivedEventHandler PartDataReceivedEvent = null;
			
		protected virtual void OnPartDataReceivedEvent(PartDataReceivedEventArgs e)
		{
			if (PartDataReceivedEvent != null)
			{
				PartDataReceivedEvent(this, e);        
			}
		}
					
		/// <summary>
		/// Event that is raised when the download stops (cancelled or error).
		/// </summary>
		public event PartDownloadStoppedEventHandler PartDownloadStoppedEvent = null;

		protected virtual void OnPartDownloadStoppedEvent(PartDownloadStoppedEventArgs e)
		{
			if (PartDownloadStoppedEvent != null)
			{
				PartDownloadStoppedEvent(this, e);        
			}
		}

		/// <summary>
		/// Event that is raised when the download finished (successfully).
		/// </summary>
		/// <remarks>
		/// This event indicates the part has finished.  There were may be others running for tis file too.
		/// </remarks>
		public event PartDownloadFinishedEventHandler PartDownloadFinishedEvent = null;
			
		protected virtual void OnPartDownloadFinishedEvent(PartDownloadFinishedEventArgs e)
		{
			if (PartDownloadFinishedEvent != null)
			{
				PartDownloadFinishedEvent(this, e);        
			}
		}
		#endregion
	}
}
