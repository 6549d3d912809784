using System;
using System.Collections;
using System.IO;

namespace SharpDownload
{
	/// <summary>
	/// Downloads a file, optionally split into several file parts which are combined when complete.
	/// </summary>
	public class FileDownload
	{
		#region Constants
		
		/// <summary>
		/// Files of this many bytes or fewer are always fetched as a single part.
		/// </summary>
		private const long MIN_SPLIT_SIZE = 20000;
		private const int MAX_FILE_PARTS = 4;
		#endregion

		#region Variables
		
		private string localFolder;
		private DownloadInfo downloadInfo = new DownloadInfo();
		private FileDownloadModeEnum fileMode = FileDownloadModeEnum.BinaryMode;
		private ArrayList fileParts;
		private bool deletePartsAfterCombine = false;
		private bool _SingleFilePart;
		private readonly object combineLock = new object();
		private ArrayList combinedParts;

		private FileDownloadCommandEnum downloadCommand = FileDownloadCommandEnum.NoCommand;
		#endregion
			
		#region Construction
		/// <summary>
		/// Construct a file download object to allow the download of a file
		/// over a download protocol (FTP, HTTP, HTTPS).
		/// </summary>
		public FileDownload()
		{
		}
		#endregion

		#region Enumerations

		/// <summary>
		/// Enumeration for file mode types.  Can be ASCII or Bnary mode.
		/// </summary>
		/// <remarks>
		/// ASCII mode strips off the CR/LF from a line of text and adds only the LF.  This is used as a horrible
		/// hack to get over incompatibilities between Windows and Unix environments.
		/// <para>
		/// Binary mode transmits all of the file data including the CR/LF codes and does not add or strip any characters.
		/// </para>
		/// </remarks>
		public enum FileDownloadModeEnum
		{
			/// <summary>
			/// File download mode is binary mode.  This is the default mode.
			/// </summary>
			BinaryMode = 0,
			/// <summary>
			/// File download mode is ASCII mode.  This performs line conversion by removing CR/LF and then adding LF.
			/// </summary>
			ASCIIMode = 1
		}

		/// <summary>
		/// Enumeration used for commands used during the download process
		/// </summary>
		public enum FileDownloadCommandEnum
		{
			/// <summary>
			/// No command for file downloads.  The system is normal running/idle.
			/// </summary>
			NoCommand = 0,
			/// <summary>
			/// Pause will stop a file download with the intention of resumeing.
			/// </summary>
			Pause = 1,
			/// <summary>
			/// Stop will stop a download dead.
			/// </summary>
			Stop = 2
		}
		#endregion

		#region Event Args

		/// <summary>
		/// Class for event arguments of the event <c>PartDownloadStartedEvent</c>.
		/// </summary>
		public class PartDownloadStartedEventArgs : EventArgs
		{
			private readonly int partNumber;
			private readonly long partSize;

			/// <summary>
			/// Constructor for a PartDownloadStartedEventArgs object
			/// </summary>
			/// <param name="PartNumber">The file part number that has started downloading</param>
			/// <param name="PartSize">The file size of the file part</param>
			public PartDownloadStartedEventArgs(int PartNumber, long PartSize)
			{
				partNumber = PartNumber;
				partSize = PartSize;
			}
				
			/// <summary>
			/// Return the number of the file part
			/// </summary>
			public int PartNumber
			{
				get 
				{
					return partNumber;
				}
			}
			/// <summary>
			/// Return the size of the file part (not the rest of the file)
			/// </summary>
			public long PartSize
			{
				get 
				{
					return partSize;
				}
			}
		}
		/// <summary>Event delegate for <c>PartDownloadStartedEvent</c></summary>
		public delegate void PartDownloadStartedEventHandler(PartDownloadStartedEventArgs e);

		/// <summary>
		/// Class for event arguments of the event <c>DownloadStartedEvent</c>.
		/// </summary>
		public class DownloadStartedEventArgs : EventArgs
		{
			private readonly long fileSize;

			/// <summary>
			/// Constructor for a DownloadStartedEventArgs object
			/// </summary>
			/// <param name="FileSize">Size of the file that is about to be downloaded</param>
			public DownloadStartedEventArgs(long FileSize)
			{
				fileSize = FileSize;
			}
				
			/// <summary>
			/// Size of the file that is about to be downloaded.
			/// </summary>
			public long FileSize
			{
				get 
				{
					return fileSize;
				}
			}
		}
		/// <summary>Event delegate for <c>DownloadStartedEvent</c></summary>
		public delegate void DownloadStartedEventHandler(DownloadStartedEventArgs e);    

		/// <summary>
		/// Class for event arguments of the event <c>DataReceivedEvent</c>.
		/// </summary>
		public class DataReceivedEventArgs : EventArgs
		{
			private readonly int partNumber;
			private readonly long bytesDownloaded;

			/// <summary>
			/// Constructor for DataReceivedEventArgs
			/// </summary>
			/// <param name="PartNumber">Part number of the file part that has received the data</param>
			/// <param name="BytesDownloaded">Number of bytes downloaded into the file so far</param>
			public DataReceivedEventArgs(int PartNumber, long BytesDownloaded)
			{
				partNumber = PartNumber;
				bytesDownloaded = BytesDownloaded;
			}
				
			/// <summary>
			/// Part number of the file part that has received the data
			/// </summary>
			public int PartNumber
			{
				get 
				{
					return partNumber;
				}
			}
			/// <summary>
			/// Number of bytes downloaded into the file so far
			/// </summary>
			public long BytesDownloaded
			{
				get 
				{
					return bytesDownloaded;
				}
			}
		}
		/// <summary>
		/// Event delegate for <c>DataReceivedEvent</c>
		/// </summary>
		public delegate void DataReceivedEventHandler(DataReceivedEventArgs e);    
			
		/// <summary>
		/// Class for event arguments of the event <c>DownloadStoppedEvent</c>.
		/// </summary>
		public class DownloadStoppedEventArgs : EventArgs
		{
			private readonly int partNumber;

			/// <summary>
			/// Constructor for a DownloadStoppedEventArgs object
			/// </summary>
			/// <param name="PartNumber">The part number of the file part that has stoppped downloading</param>
			public DownloadStoppedEventArgs(int PartNumber)
			{
				partNumber = PartNumber;
			}
				
			/// <summary>
			/// Part number of the file part that has stopped downloading
			/// </summary>
			public int PartNumber
			{
				get 
				{
					return partNumber;
				}
			}
		}
		/// <summary>
		/// Event delegate for <c>DownloadStoppedEvent</c>
		/// </summary>
		public delegate void DownloadStoppedEventHandler(DownloadStoppedEventArgs e);    

		/// <summary>
		/// Class for event arguments of the event <c>DownloadFinished</c>.
		/// </summary>
		public class DownloadFinishedEventArgs : EventArgs
		{
			private readonly int partNumber;
			private readonly long partSize;

			/// <summary>
			/// Constructor for a DownloadFinishedEventArgs object
			/// </summary>
			/// <param name="PartNumber">Part number of the file part that has finished downloading</param>
			/// <param name="PartSize">The size, in bytes of the file part that has just finished downloading</param>
			public DownloadFinishedEventArgs(int PartNumber, long PartSize)
			{
				partNumber = PartNumber;
				partSize = PartSize;
			}
				
			/// <summary>
			/// Part number of the file part that has finished downloading
			/// </summary>
			public int PartNumber
			{
				get 
				{
					return partNumber;
				}
			}

			/// <summary>
			/// Part size of the file part that has finished downloading
			/// </summary>
			public long PartSize
			{
				get 
				{
					return partSize;
				}
			}
		}
		/// <summary>
		/// Event delegate for <c>DownloadFinishedEvent</c>
		/// </summary>
		public delegate void DownloadFinishedEventHandler(DownloadFinishedEventArgs e);    

		/// <summary>
		/// Class for event arguments of the event <c>DownloadCompletedEvent</c>.
		/// </summary>
		public class DownloadCompletedEventArgs : EventArgs
		{
			/// <summary>
			/// Constructor for DownloadCompletedEventArgs
			/// </summary>
			public DownloadCompletedEventArgs()
			{
			}
		}
		/// <summary>
		/// Event delegate for <c>DownloadCompletedEvent</c>
		/// </summary>
		public delegate void DownloadCompletedEventHandler(DownloadCompletedEventArgs e);

		/// <summary>
		/// Class for event arguments of the event <c>DownloadFailedEvent</c>.
		/// </summary>
		public class DownloadFailedEventArgs : EventArgs
		{
			private string message = string.Empty;

			/// <summary>
			/// Constructor for DownloadFailedEvent
			/// </summary>
			/// <param name="Message">Reason why the download failed</param>
			public DownloadFailedEventArgs(string Message)
			{
				message = Message;
			}
				
			/// <summary>
			/// Reason why the download failed.
			/// </summary>
			public string Message
			{
				get 
				{
					return message;
				}
			}
		}
		/// <summary>
		/// Event delegate for <c>DownloadFailedEvent</c>
		/// </summary>
		public delegate void DownloadFailedEventHandler(DownloadFailedEventArgs e);
		#endregion
		

		#region Methods

		/// <summary>
		/// Create the number of file parts needed to split the file download into equal sizes
		/// </summary>
		/// <param name="numParts">Number of file parts needed</param>
		/// <exception cref="ApplicationException">Thrown when an invalid numParts value is passed in.</exception>
		public void CreateFileParts(int numParts)
		{
			// Zero or negative counts throw. A valid count replaces any existing list, dropping
			// the old parts.
			if (numParts <= 0)
			{
				throw new ApplicationException("Invalid number of file parts.  You must have at least one file part.");
			}
				
			fileParts = new ArrayList();
			for (int i = 0; i < numParts; i++)
			{
				fileParts.Add(new FilePart(i));
			}
		}

		/// <summary>
		/// Add a new file part to the array list of existing file parts.
		/// </summary>
		public void AddFilePart()
		{
			// When no list exists yet, AddFilePart creates one holding a single part numbered 0.
			if (fileParts == null)
			{
				CreateFileParts(1);
				return;
			}
			fileParts.Add(new FilePart(fileParts.Count));
		}

		/// <summary>
		/// Indexer for FilePart list
		/// </summary>
		/// <param name="index">Index in the array list of the FilePart</param>
		/// <returns>FilePart requested</returns>
		/// <exception cref="IndexOutOfRangeException">Thrown when the index is beyond the bounds of the file part array.</exception>
		/// <exception cref="InvalidCastException">Thrown when the object in the array list is not of type FilePart.</exception>
		public FilePart this[int index]
		{
			get
			{
				if (index < 0 || index >= fileParts.Count)
				{
					throw new IndexOutOfRangeException();
				}

				return (FilePart)fileParts[index];
			}
			set
			{
				if (index < 0 || index >= fileParts.Count)
				{
					throw new IndexOutOfRangeException();
				}

				fileParts[index] = value;
			}
		}
		#endregion

		#region Properties

		/// <summary>
		/// Source address for the file to be downloaded.
		/// </summary>
		/// <value>
		/// Fully qualified path to the file to be downloaded.
		/// </value>
		public string SourceAddress
		{
			get { return downloadInfo.URL; }
			set { downloadInfo.URL = value; }
		}

		/// <summary>
		/// Local folder where the file will be created on the local filesystem.
		/// </summary>
		public string LocalFolder
		{
			get
			{
				return localFolder;
			}
			set
			{
				// LocalPath on DownloadInfo is kept in step with LocalFolder, and each part's
				// destination is built from that info.
				localFolder = value;
				downloadInfo.LocalPath = value;
			}
		}

		/// <summary>
		/// Gets or sets the file download mode for this file download.
		/// </summary>
		/// <value>
		/// Files can be downloaded either in Binary mode or ASCII mode.
		/// ASCII mode strips off the CR/LF from a line of text and adds only the LF.  This is used as a horrible
		/// hack to get over incompatibilities between Windows and Unix environments.
		/// <para>
		/// Binary mode transmits all of the file data including the CR/LF codes and does not add or strip any characters.
		/// </para>
		/// </value>
		public FileDownloadModeEnum FileDownloadMode
		{
			get 
			{
				return fileMode;
			}
			set 
			{
				fileMode = value;
			}
		}
			
		/// <summary>
		/// Returns the total number of bytes downloaded from all FilePart instances
		/// </summary>
		public long BytesDownloaded
		{
			get
			{
				// This getter and NumFileParts throw NullReferenceException if called before any
				// parts are created.
				if (fileParts.Count == 0)
				{
					return 0;
				}

				long ret = 0;
				for (int i = 0; i < fileParts.Count; i++)
				{
					FilePart f = (FilePart)fileParts[i];
					ret += f.BytesDownloaded;
				}

				return ret;				
			}
		}

		/// <summary>
		/// Sets whether or not the file part output files are deleted after the final combined file
		/// has been created.  The default value is false.
		/// </summary>
		public bool DeletePartsAfterCombine
		{
			set
			{
				deletePartsAfterCombine = value;
			}
		}

		/// <summary>
		/// If set, the download is forced not to be split into more than one part
		/// </summary>
		public bool SingleFilePart
		{
			set
			{
				_SingleFilePart = value;
			}
		}

		/// <summary>
		/// Gets the number of file parts associated with this FileDownload instance.
		/// </summary>
		public int NumFileParts
		{
			get
			{
				return fileParts.Count;
			}
		}

		/// <summary>
		/// Returns the DownloadInfo class containing information about the target file download.
		/// </summary>
		public DownloadInfo DownloadInfo
		{
			get
			{
				return downloadInfo;
			}
		}
		#endregion

		#region Download Properties
		/// <summary>
		/// Gets and sets the command for the file download.  Normally this should be set to
		/// <c>NoCommand</c> during normal operation.  It can be possible to <c>Pause</c> the
		/// download or <c>Stop</c> the download dead.
		/// </summary>
		/// <seealso cref="FileDownloadCommandEnum"/>
		public FileDownloadCommandEnum Command
		{
			get
			{
				return downloadCommand;
			}
			// The command is stored even before any parts exist; parts created later start with
			// NoCommand and do not pick up this value.
			set
			{
				downloadCommand = value;

				if (fileParts == null)
				{
					return;
				}
				// Set on all pre-existing file parts.
				foreach (FilePart fp in fileParts)
				{
					if (fp != null)
					{
						fp.Command = value;
					}
				}
			}
		}
		#endregion

		#region Async Functions
		/// <summary>
		/// Creates a worker thread and starts the download for this FileDownload instance.
		/// </summary>
		/// <returns>A new, suspended, thread which will perform the downloading.</returns>
		/// <remarks>
		/// Async functions can be used or the download can be synchronous.
		/// </remarks>
		public System.Threading.Thread AsyncDownload()
		{
			try
			{
				// The thread is created but not started, so the caller must call Start on it.
				return new System.Threading.Thread(new System.Threading.ThreadStart(StartDownload));
			}
			catch (Exception ex)
			{
				OnDownloadFailedEvent(new DownloadFailedEventArgs(ex.Message));
				return null;
			}
		}

		/// <summary>
		/// Starts the download for this FileDownload instance
		/// </summary>
		public void StartDownload()
		{
			ProtocolClient protocol = null;
			try
			{
				protocol = SharpDownload.ProtocolClient.GetProtocolClient(downloadInfo);

				if (!protocol.IsLoggedIn)
				{
					protocol.Login();
				}

				try
				{
					// The size is read from Directory plus "/" plus FileName, and the same path is
					// used below for CanResume and for each part's SourceFile.
					downloadInfo.FileSize = protocol.GetFileSize(downloadInfo.Directory + "/" + downloadInfo.FileName);
				}
				catch (HttpClient.HttpRedirectException hre)
				{
					// On a redirect the current client is closed, the URL is replaced and the
					// whole setup runs again; a chain of redirects recurses once per hop.
					protocol.Close();

					downloadInfo.URL = hre.URL;

					StartDownload();
					return;
				}
			}
			catch (ProtocolClient.ProtocolException pe)
			{
				// Only ProtocolException is turned into DownloadFailedEvent here; other exceptions
				// from login or the size query reach the caller of StartDownload.
				OnDownloadFailedEvent(new DownloadFailedEventArgs(pe.Message));
				return;
			}
			
			// Any exception from CanResume closes the client and is reported through
			// DownloadFailedEvent.
			try
			{
				downloadInfo.ResumeSupported = protocol.CanResume(downloadInfo.Directory + "/" + downloadInfo.FileName);
			}
			catch (Exception ex)
			{
				protocol.Close();
				OnDownloadFailedEvent(new DownloadFailedEventArgs(ex.Message));
				return;
			}
			protocol.Close();
			protocol = null;

			if (downloadInfo.ResumeSupported)
			{
				long split = downloadInfo.FileSize;
				long remainder = 0;
				long pSize = 0;

				// Splitting happens only when the server reports resume support, the size exceeds
				// MIN_SPLIT_SIZE and SingleFilePart is not set; otherwise one part covers the
				// whole file.
				if (split > MIN_SPLIT_SIZE && !_SingleFilePart)
				{
					// How many parts to split the file into.  Should be 4, we need to mop up the remainder after the split
					remainder = split % MAX_FILE_PARTS;
					// Worked example: a 100003 byte file gives remainder 3 and pSize 25000, so
					// parts 0 to 2 get 25000 bytes each at offsets 0, 25000 and 50000, and part 3
					// gets 25003 bytes at offset 75000.
					pSize = (split - remainder)/MAX_FILE_PARTS;
			
					CreateFileParts(MAX_FILE_PARTS);				
			
					for (int i = 0; i < MAX_FILE_PARTS; i++)
					{
						this[i].SourceFile = downloadInfo.Directory + "/" + downloadInfo.FileName;
						// Each part writes to its own file named with the part index as a suffix,
						// and those files are joined in list order once every part is complete.
						this[i].DestinationFile = downloadInfo.LocalPathFile + "." + i.ToString();
						this[i].ByteOffset = i*pSize;
						// Only the last part takes the remainder, so the part sizes always add up
						// to FileSize exactly.
						if (i != MAX_FILE_PARTS - 1)
						{
							this[i].PartSize = pSize; 
						}
						else
						{
							this[i].PartSize = pSize + remainder;
							// IsLastPart goes to the protocol client together with the offset and
							// size, so only the final range is marked as reaching the end of the
							// file.
							this[i].IsLastPart = true;
						}
					}
				}
				else
				{
					CreateFileParts(1);
					this[0].SourceFile = downloadInfo.Directory + "/" + downloadInfo.FileName;
					this[0].DestinationFile = downloadInfo.LocalPathFile + ".0";
					this[0].PartSize = downloadInfo.FileSize;
					this[0].ByteOffset = 0; // This is the whole file (only 1 file part)
				}
			}
			else
			{
				// No resume support
				CreateFileParts(1);
				this[0].SourceFile = downloadInfo.Directory + "/" + downloadInfo.FileName;
				this[0].DestinationFile = downloadInfo.LocalPathFile + ".0";
				this[0].PartSize = downloadInfo.FileSize;
				this[0].ByteOffset = 0; // This is the whole file (only 1 file part)
			}

			// The handlers are attached before AsyncDownload on each part so that events raised
			// right after the download begins still reach this object.
			for (int i = 0; i < NumFileParts; i++)
			{
				this[i].PartDownloadStartedEvent += new FilePart.PartDownloadStartedEventHandler(PartDownloadStarted);
				this[i].PartDataReceivedEvent += new FilePart.PartDataReceivedEventHandler(PartDataReceived);
				this[i].PartDownloadStoppedEvent += new FilePart.PartDownloadStoppedEventHandler(PartDownloadStopped);
				this[i].PartDownloadFinishedEvent += new FilePart.PartDownloadFinishedEventHandler(PartDownloadFinished);
				this[i].AsyncDownload(downloadInfo);
			}

			// DownloadStartedEvent fires only after every part has been started, so part events
			// can arrive before it.
			OnDownloadStartedEvent(new DownloadStartedEventArgs(downloadInfo.FileSize));			
		}

		private void PartDownloadStarted(FilePart sender, FilePart.PartDownloadStartedEventArgs e)
		{
			try
			{
				// The part number is used as a list index, which holds because CreateFileParts
				// numbers parts 0 to n-1 in order.
				OnPartDownloadStartedEvent(new PartDownloadStartedEventArgs(e.PartNumber, this[e.PartNumber].PartSize));
			}
			catch (Exception) {}
			
		}

		private void PartDataReceived(FilePart sender, FilePart.PartDataReceivedEventArgs e)
		{
			try
			{
				OnDataReceivedEvent(new DataReceivedEventArgs(sender.PartNumber, sender.BytesDownloaded));
			}
			catch (Exception) {}
		}

		private void PartDownloadStopped(FilePart sender, FilePart.PartDownloadStoppedEventArgs e)
		{
			try
			{
				OnDownloadStoppedEvent(new DownloadStoppedEventArgs(sender.PartNumber));
			}
			catch (Exception) {}
		}

		/// <summary>
		/// Each part calls this from its own completion callback, so several calls can run at once
		/// and only the one that sees every part complete goes on to join the files.
		/// </summary>
		private void PartDownloadFinished(FilePart sender, FilePart.PartDownloadFinishedEventArgs e)
		{
			try
			{
				OnDownloadFinishedEvent(new DownloadFinishedEventArgs(sender.PartNumber, sender.PartSize));

				// If any part is still incomplete, return and wait for the next part to finish.
				foreach (FilePart fp in fileParts)
				{
					if (!fp.IsDownloadComplete)
					{
						return;
					}
				}

				lock (combineLock)
				{
					if (combinedParts == fileParts)
					{
						return;
					}
					combinedParts = fileParts;
				}

				// All parts of the download are complete, put them together.
				using (FileStream os = new FileStream(Path.Combine(LocalFolder, downloadInfo.FileName), FileMode.Create, FileAccess.Write))
				{
					using (BinaryWriter bw = new BinaryWriter(os))
					{
						// Open all input streams and output to the final file
						foreach (FilePart fp in fileParts)
						{
							using (FileStream input = new FileStream(fp.DestinationFile, FileMode.Open, FileAccess.Read))
							{
								using (BinaryReader br = new BinaryReader(input))
								{
									// Each part file is read fully into memory, and the int cast
									// limits a single part to int.MaxValue bytes.
									byte[] buffer = new byte[input.Length];
									br.Read(buffer, 0, (int)input.Length);
									br.Close();
									input.Close();
									bw.Write(buffer);
								}
							}
						}

						bw.Close();
						os.Close();

						// The download has finished, so we can delete all the partial files.
						if (deletePartsAfterCombine)
						{
							foreach (FilePart fp in fileParts)
							{
								File.Delete(fp.DestinationFile);
							}
						}

						// The download has combined all the file parts and will finish
						OnDownloadCompletedEvent(new DownloadCompletedEventArgs());
					}
				}
			}
			catch (Exception ex) 
			{
				OnDownloadFailedEvent(new DownloadFailedEventArgs(ex.Message));
			}
		}
		#endregion

		#region Download Progress Events
		/// <summary>
		/// Event that triggers when a file part is started download
		/// </summary>
		public event PartDownloadStartedEventHandler PartDownloadStartedEvent = null;
		/// <summary>
		/// This function fires the <c>PartDownloadStarted</c> event
		/// </summary>
		protected virtual void OnPartDownloadStartedEvent(PartDownloadStartedEventArgs e)
		{
			if (PartDownloadStartedEvent != null)
			{
				PartDownloadStartedEvent(e);        
			}
		}

		/// <summary>
		/// Event that triggers when the overall file download is started
		/// </summary>
		public event DownloadStartedEventHandler DownloadStartedEvent = null;
			
		/// <summary>
		/// This function fires the <c>DownloadStartedEvent</c> event
		/// </summary>
		protected virtual void OnDownloadStartedEvent(DownloadStartedEventArgs e)
		{
			if (DownloadStartedEvent != null)
			{
				DownloadStartedEvent(e);        
			}
		}

		/// <summary>
		/// Event that triggers when a file part has data received
		/// </summary>
		public event DataReceivedEventHandler DataReceivedEvent = null;
			
		/// <summary>
		/// This function fires the <c>DataReceivedEvent</c> event
		/// </summary>
		protected virtual void OnDataReceivedEvent(DataReceivedEventArgs e)
		{
			if (DataReceivedEvent != null)
			{
				DataReceivedEvent(e);        
			}
		}
			
			
		/// <summary>
		/// Event that triggers when a file part has its download stopped.
		/// <para>Stopped could be a pause, cancel or error of some kind.</para>
		/// </summary>
		public event DownloadStoppedEventHandler DownloadStoppedEvent = null;
			

		/// <summary>
		/// This function fires the <c>DownloadStoppedEvent</c> event
		/// </summary>
		protected virtual void OnDownloadStoppedEvent(DownloadStoppedEventArgs e)
		{
			if (DownloadStoppedEvent != null)
			{
				DownloadStoppedEvent(e);        
			}
		}

		/// <summary>
		/// Event that triggers when an individual file part has finished downloadeding.
		/// </summary>
		/// <remarks>This should not be confused with the whole file finishing.</remarks>
		public event DownloadFinishedEventHandler DownloadFinishedEvent = null;
			
			
		/// <summary>
		/// This function fires the <c>DownloadFinishedEvent</c> event
		/// </summary>
		protected virtual void OnDownloadFinishedEvent(DownloadFinishedEventArgs e)
		{
			if (DownloadFinishedEvent != null)
			{
				DownloadFinishedEvent(e);        
			}
		}
	
		/// <summary>
		/// Event that triggers when the whole file has been downloaded and assembled.
		/// <para>This is the final event and the FileDownload process has completed.</para>
		/// </summary>
		public event DownloadCompletedEventHandler DownloadCompletedEvent = null;
			
		/// <summary>
		/// This function fires the <c>DownloadCompletedEvent</c> event
		/// </summary>
		protected virtual void OnDownloadCompletedEvent(DownloadCompletedEventArgs e)
		{
			if (DownloadCompletedEvent != null)
			{
				DownloadCompletedEvent(e);        
			}
		}

		/// <summary>
		/// Event that triggers when an download error has occurred.
		/// </summary>
		public event DownloadFailedEventHandler DownloadFailedEvent = null;
			
			
		/// <summary>
		/// This function fires the <c>DownloadFailedEvent</c> event
		/// </summary>
		protected virtual void OnDownloadFailedEvent(DownloadFailedEventArgs e)
		{
			if (DownloadFailedEvent != null)
			{
				DownloadFailedEvent(e);        
			}
		}
		#endregion
	}
}
