using System;
using System.IO;
using System.Net.Sockets;
using System.Text;
using System.Windows.Forms;

namespace SharpDownload {
	/// <summary>
	/// HTTP implementation of ProtocolClient that writes each request by hand over a socket and
	/// parses the status line itself; only responses in the 200 or 206 range are treated as usable.
	/// </summary>
	public class HttpClient : ProtocolClient {
		private FileDownload.FileDownloadCommandEnum command = FileDownload.FileDownloadCommandEnum.NoCommand;
        private const string MODULE_NAME = "HttpClient";
        private const string CRLF = "\r\n"; // carriage return, line feed (\x0D\x0A)
        /// <summary>
        /// Port defaults to 80 and can be reassigned before Login opens the socket.
        /// </summary>
        public HttpClient() {
            this.Port = 80;
        }

        /// <summary>
		/// Close the connection to the HTTP server.
		/// </summary>
		public override void Close() {
			// loggedin is cleared only when a socket exists; cleanup then clears it
			// unconditionally and nulls the socket, so Close can be called twice.
			if (clientSocket != null) {
				clientSocket.Close();
				loggedin = false;
			}

            this.cleanup();
		}

        /// <summary>
        /// Probes the server root.
        /// </summary>
        public override bool CanResume() {
            return this.CanResume("/");
        }

        /// <summary>
        /// Sends a HEAD request for only the first byte (bytes=0-0). A server that honours ranges
        /// answers 206, while one that ignores them answers 200, which counts as false. Logs
        /// in first if needed, and always closes the connection afterwards because the request asks
        /// for Connection: close.
        /// </summary>
        public override bool CanResume(string remFileName) {
            if(!loggedin) {
                Login();
            }

            // The leading slash is added here, so remFileName should not start with one or the
            // path gets a double slash.
            string command = "HEAD /" + remFileName + " HTTP/1.1" + CRLF;
            command += "Host: " + Server + CRLF;
            command += "Range: bytes=0-0" + CRLF;
            command += "Connection: close" + CRLF;
            // The blank line ends the header block; sendCommand appends one more CRLF after it.
            command += CRLF;

            this.sendCommand(command);
            this.Close();

            if (this.resultCode == 206) { // If server returns 206 it means the server supports resuming
                return true;
            } else {
                return false;
            }
        }

        /// <summary>
        /// Returns the Content-Length reported by a HEAD request. A 302 response is turned into
        /// HttpRedirectException carrying the Location value, and any other status throws
        /// HttpException. If no Content-Length header appears, the result is 0.
        /// </summary>
        public override long GetFileSize(string fileName) {
            long fileSize = 0;
            const string HDR_CONTENTLENGTH = "Content-Length: ";
            const string HDR_LOCATION = "Location: ";

            if(!loggedin) {
                Login();
            }

            string command = "HEAD /" + fileName + " HTTP/1.1" + CRLF;
            command += "Host: " + Server + CRLF;
            command += "Connection: keep-alive" + CRLF;
            command += CRLF;

            this.sendCommand(command);

            // fullMessage holds the response split on both CR and LF, so empty entries sit between
            // the header lines; only lines containing the header text are matched.
            if (this.resultCode == 200) {
                foreach (string line in this.fullMessage) {
                    int Index = line.IndexOf(HDR_CONTENTLENGTH, 0);
                    if(Index != -1) {
                        // The value is taken from just past the header name, so this assumes the
                        // header begins the line with exactly one space after the colon.
                        // long.Parse throws on anything that is not a number.
                        fileSize = long.Parse(line.Substring(HDR_CONTENTLENGTH.Length, line.Length - HDR_CONTENTLENGTH.Length));
                        break;
                    }
                }
            } else if(this.resultCode == 302) {
                string newURL = string.Empty;
                foreach (string line in this.fullMessage) {
                    int Index = line.IndexOf(HDR_LOCATION, 0);
                    if(Index != -1) {
                        newURL = line.Substring(HDR_LOCATION.Length, line.Length - HDR_LOCATION.Length);
                        break;
                    }
                }
                // A 302 with no Location header cannot be followed, so it is reported as a
                // different error from the redirect.
                if(newURL == string.Empty) {
                    throw new System.ApplicationException("HTTPClient ERROR: 302 returned, but couldn't find new URI in header!");
                }
                throw new HttpRedirectException(newURL);
            } else {
                // result is the status line; dropping its first 4 characters leaves the text after
                // "HTTP" in the message.
                throw new HttpException(this.result.Substring(4));
            }

            // Reached only on 200; the error paths throw before this point and leave the socket
            // open.
            this.Close();

            return fileSize;
        }


        public override void StopDownload() {
        }

        /// <summary>
        /// The shorter overloads fill in defaults: an empty local name, no resume, zero offsets, an
        /// unknown total size of 0, and not the last part.
        /// </summary>
        public override ProtocolClient.DownloadResult Download(string remFileName) {
            return this.Download(remFileName, "", false);
        }

        public override ProtocolClient.DownloadResult Download(string remFileName, bool resume) {
            return this.Download(remFileName, "", resume);
        }

        public override ProtocolClient.DownloadResult Download(string remFileName, string locFileName) {
            return this.Download(remFileName, locFileName, false);
        }

        public override ProtocolClient.DownloadResult Download(string remFileName, string locFileName, bool resume) {
            return this.Download(remFileName, locFileName, resume, 0);
        }

        public override ProtocolClient.DownloadResult Download(string remFileName, string locFileName, bool resume, long byteOffset) {
            return this.Download(remFileName, locFileName, resume, byteOffset, 0);
        }
        
        public override ProtocolClient.DownloadResult Download(string remFileName, string locFileName, bool resume, long byteOffset, long byteStopDownload) {
            return this.Download(remFileName, locFileName, resume, byteOffset, byteStopDownload, 0);
        }

        public override ProtocolClient.DownloadResult Download(string remFileName, string locFileName, bool resume, long byteOffset, long byteStopDownload, long totalFileSize) {
            return this.Download(remFileName, locFileName, resume, byteOffset, byteStopDownload, totalFileSize, false);
        }

		/// <summary>
		/// Download remFileName from HTTP Server to locFileName on local machine.
		/// The download can be resumed from last time, or, if resume == false, downloaded from start.
		/// </summary>
		/// <param name="remFileName">The filename to download from HTTP Server</param>
		/// <param name="locFileName">The filename to save as on the local machine</param>
        /// <param name="resume">Whether to resume a previously failed download from last received byte, or download the entire file from start</param>
		/// <returns>ProtocolClient.DownloadResult</returns>
        public override ProtocolClient.DownloadResult Download(string remFileName, string locFileName, bool resume, long byteOffset, long byteStopDownload, long totalFileSize, bool isLastPart) {
			// Main download routine. byteOffset moves the range start, byteStopDownload sets the
			// part length (0 means read to the end of the file), and isLastPart forces an
			// open-ended range. Returns Paused when Command was set during the transfer, and
			// Finished otherwise.
			bool isHeader = false;
			bool stop = false;
            long existLength = 0;
            string requestString = string.Empty;

	        ProtocolClient.DataReceivedEventArgs progress;
            OnDownloadStartedEvent(new ProtocolClient.DownloadStartedEventArgs());

            DateTime aDateTimePlusTimeout;
            // The local stream is opened before anything is sent, so an existing partial file
            // determines where resuming starts.
            FileStream localFileStream = this.GetLocalFileStream(locFileName, remFileName);

            if (resume) {
                // Resume if the file already exists in locFileName
                existLength = localFileStream.Length;

                // and raise the DataReceived event, because we are resuming an earlier download
                if (existLength > 0) {
                    progress = new ProtocolClient.DataReceivedEventArgs(localFileStream.Length);
                    OnDataReceivedEvent(progress);
                } 

                // Only download if the file exists and is NOT fully downloaded already
                if ((existLength > 0 | byteOffset > 0 | byteStopDownload > 0) ) {
                    // The completeness check applies only when the caller supplies a positive
                    // total size.
                    if (existLength >= totalFileSize && totalFileSize > 0) { // if this file has already been fully downloaded
                        localFileStream.Close();
                        return ProtocolClient.DownloadResult.Finished;
                    }

// This is to add a range header onto the request string to specify our resuming point
                    requestString = "GET /" + remFileName + " HTTP/1.1" + CRLF;
                    requestString += "Host: " + this.Server + CRLF;

                    // Example: 1000 bytes already on disk and byteOffset 5000 give a request
                    // starting at byte 6000.
                    long startPos = (existLength + byteOffset);

                    if (byteStopDownload == 0 | isLastPart) {
                        requestString += "Range: bytes=" + startPos + "-" + CRLF;
                    } else {
						// HTTP ranges include both ends, so bytes=6000-6100 asks for 101 bytes.
						requestString += "Range: bytes=" + startPos + "-" + (startPos + byteStopDownload - 1) + CRLF;
                    }

                    requestString += "Connection: close" + CRLF;
                    requestString += CRLF;
                }

                // Appends after the existing bytes. If resume is set but all three values are
                // zero, requestString stays empty and only a CRLF is sent.
                localFileStream.Seek(existLength, SeekOrigin.Begin);
            } else {        
                requestString = "GET /" + remFileName + " HTTP/1.1" + CRLF;
                requestString += "Host: " + this.Server + CRLF;
                requestString += "Connection: close" + CRLF;
                requestString += CRLF;
            }

            // Send the command to the server
            Socket socketData = this.createDataSocket();

            // The extra CRLF follows the blank line already at the end of requestString.
            byte[] cmdBytes = Encoding.ASCII.GetBytes(requestString + CRLF);
            socketData.Send(cmdBytes, cmdBytes.Length, 0);
            
			try
            {
                do {
                    // The deadline is recomputed on every pass, so the timeout limits the time
                    // between receives, not the whole transfer.
                    aDateTimePlusTimeout = DateTime.Now.AddSeconds(this.timeoutSeconds);
                    this.ResetBuffer();
                    bytes = socketData.Receive(buffer, buffer.Length, 0);
                    if(bytes <= 0) {
                        stop = true;
                    }

                    // The first chunk must contain the status line and all headers; anything other
                    // than 206 aborts, except a plain 200 to a request without a range.
                    if (!isHeader) {			
                        message = ASCII.GetString(buffer, 0, bytes);
                        // Characters 9 to 11 of "HTTP/1.1 206 ..." are the status code.
                        resultCode = int.Parse(message.Substring(9, 3));
                        if(resultCode == 206 || (resultCode == 200 && !resume)) {
                            byte[] Seperator = ASCII.GetBytes("\r\n\r\n");
                            for (int i = 0; i < buffer.Length - 4; i++) {
                                if(buffer[i] == Seperator[0] && buffer[i + 1] == Seperator[1] && buffer[i + 2] == Seperator[2] && buffer[i + 3] == Seperator[3]) {
                                    isHeader = true; // Done, pass the header and ignore as of now...

                                    // Keeps only the body bytes that follow the blank line.
                                    buffer = this.CopyToSmallArray(buffer, buffer.Length - (i + 4), i + 4);
                                    bytes = buffer.Length;
                                    break;
                                }
                            }
                            if (!isHeader)
                            { 
                                throw new ApplicationException("Could not find start of the body, cannot continue!");
                            } 
                        } else {
                            throw new ApplicationException("Result code [" + resultCode + "] returned, cannot continue!");
                        }
                    }

                    if (isHeader) { // Has the header passed?
                        // Once the file would reach byteStopDownload, only enough bytes to get
                        // there are written, and the loop then ends.
                        if(!isLastPart && !stop && byteStopDownload != 0 && localFileStream.Length + bytes >= byteStopDownload) {
                            // Function to make sure to only get set amount of bytes - no overlapping
                            byte[] tempBuffer = this.CopyToSmallArray(buffer, (int)(byteStopDownload - localFileStream.Length));
                            localFileStream.Write(tempBuffer, 0, tempBuffer.Length);

                            // Buffer is copied, and written fully to file
                            stop = true;
                        } else {
                            localFileStream.Write(buffer, 0, bytes);
                        }

                        // Exceptions thrown by progress handlers are swallowed so that a faulty
                        // subscriber cannot stop the transfer.
                        try {
                            // Raise the DataReceived event
                            progress = new ProtocolClient.DataReceivedEventArgs(localFileStream.Length);
                            OnDataReceivedEvent(progress);
                        } catch(Exception ) {
                        }
                    }
                } while ((stop == false) && (this.command == FileDownload.FileDownloadCommandEnum.NoCommand) && (aDateTimePlusTimeout > DateTime.Now));
            } catch (Exception ) {
                localFileStream.Close();
                throw;
            }

            localFileStream.Close();
			
            if (socketData.Connected) {
                socketData.Close();
            }

            // Partial downloads with byteStopDownload set skip this status check.
            if (resultCode != 200 && resultCode != 206 && byteStopDownload == 0) {
                throw new HttpException(this.result.Substring(4));
            }

            // Any command other than NoCommand, such as one set from another thread, ends the loop
            // early, and this reports the result as paused.
            if (this.Command != FileDownload.FileDownloadCommandEnum.NoCommand) {
                return ProtocolClient.DownloadResult.Paused;
            }
            return ProtocolClient.DownloadResult.Finished;
		}

		/// <summary>
		/// Reads a response and pulls the three-digit status code out of its first line; a line of
		/// 9 characters or fewer sets result to null.
		/// </summary>
		private void readResponse() {
			this.message = "";
			this.result = this.readLine();

            if (this.result.Length > 9) {
                this.resultCode = int.Parse(this.result.Substring(9, 3));
            } else {
                this.result = null;
            }
		}

        /// <summary>
        /// Keeps receiving while each Receive fills the entire buffer, on the assumption that a
        /// shorter read means the response is finished. Returns the first line and stores every
        /// split piece in fullMessage.
        /// </summary>
        private string readLine()
        {
            do
            {
                this.bytes = clientSocket.Receive(this.buffer, this.buffer.Length, 0);
                this.message += ASCII.GetString(this.buffer, 0, this.bytes);
            } while (this.bytes >= this.buffer.Length);

			string[] Splitted_Response;
			Splitted_Response = this.message.Split(new char[] { '\r', '\n' });

            if (Splitted_Response.Length == 0) {
                this.message = string.Empty;
            } else {
                this.message = Splitted_Response[0];
            }

            this.fullMessage = Splitted_Response;
			return this.message;
        }

		/// <summary>    
		/// Send a HTTP command to the HTTP server
		/// </summary>
		/// <param name="command">The HTTP command to send</param>
		private void sendCommand(string command) {
			// The extra CRLF is added after whatever terminator the caller already included.
			byte[] cmdBytes = Encoding.ASCII.GetBytes(command + CRLF);
			clientSocket.Send(cmdBytes, cmdBytes.Length, 0);
			this.readResponse();
		}

		/// <summary>
		/// Login to HTTP Server.
		/// </summary>
		public override void Login() {
            // Login only opens a socket; HTTP has no authentication step here.
            Socket socketData = createDataSocket();
            if (socketData != null) {
                clientSocket = socketData;
                loggedin = true;                
            }
		}

        private void cleanup() {
            if (clientSocket != null) {
                clientSocket.Close();
                clientSocket = null;
            }
            loggedin = false;
        }

        public override FileDownload.FileDownloadCommandEnum Command {
            get {
                return this.command;
            }
            set {
                this.command = value;
            }
        }

        /// <summary>
        /// The finalizer closes the socket if the caller never did.
        /// </summary>
        ~HttpClient() {
            this.cleanup();
        }

        #region Internal Classes - Exceptions

		/// <summary>Exceptions for Http errors</summary>
		public class HttpException : System.Exception {
			public HttpException(string message) : base(message) {
			}

			public HttpException(string message, System.Exception innerException) : base(message, innerException) {
			}
		}

        /// <summary>
        /// Raised by GetFileSize on a 302; URL holds the Location header value exactly as the
        /// server sent it.
        /// </summary>
        public class HttpRedirectException : ApplicationException {
            private string newURL = string.Empty;
            public HttpRedirectException(string URLRedirect) {
                newURL = URLRedirect;
            }

            public string URL {
                get {
                    return this.newURL;
                }
            }
        }
        #endregion
	}
}
