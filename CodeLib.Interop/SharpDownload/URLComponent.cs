using System;
using System.Text.RegularExpressions;

namespace SharpDownload
{
	public class URLComponent
	{private string urlComplete = string.Empty;
		private string protocol = string.Empty;
		private int portNumber = 0;
		private string serverAddress = string.Empty;
		private string directory = string.Empty;
		private string fileName = string.Empty;
		private string queryString = string.Empty;

		public URLComponent(){}

		/// <summary>
		/// Goes through the URL setter so the string is split at construction.
		/// </summary>
		public URLComponent(string URLAddress){URL = URLAddress;}

		public string URL
		{
			get{return urlComplete;}
			set{
				urlComplete = value;
				SplitURL(value);
			}
		}

		public string Protocol
		{
			get{return protocol;}
			set{protocol = value;}
		}

		public int Port
		{
			get{return portNumber;}
			set{portNumber = value;}
		}

		public string ServerAddress
		{
			get{return serverAddress;}
			set{serverAddress = value;}
		}

		public string Directory
		{
			get{return directory;}
			set{directory = value;}
		}

		public string FileName
		{
			get{return fileName;}
			set{fileName = value;}
		}

		public string QueryString
		{
			get{return queryString;}
			set{queryString = value;}
		}

		private void SplitURL(string urlAddress)
		{
			// Both alternatives are anchored to the start and matched case-sensitively.
			Regex rgex=new Regex("^(ftp://)|^(http://)");
			string proto = string.Empty;
			string url = string.Empty;
			string port = string.Empty;
			string dir = string.Empty;
			string file = string.Empty;
			string query = string.Empty;
			
			int directoryIndex;
			int fileIndex;
			int portIndex;
			int queryIndex;
			Match m = rgex.Match(urlAddress);
			if(m.Success)
			{
				// This first slash after the scheme ends the server part. It is -1 when there is
				// none, and then the else-if branch takes all the remaining text as the server.
				directoryIndex = urlAddress.IndexOf("/",m.Length);
				fileIndex = urlAddress.LastIndexOf("/");
				proto = m.ToString();
				
				if (m.Length< directoryIndex)
				{
					url = urlAddress.Substring(m.Length,directoryIndex-m.Length);
					
					if (directoryIndex < fileIndex)
					{
						dir = urlAddress.Substring(directoryIndex+1,fileIndex-directoryIndex-1);
					}
					
					
					// The file name is everything after the last slash. The query is cut off only
					// when "?" is not its first character.
					if (fileIndex > 0)
					{
						file = urlAddress.Substring(fileIndex+1 );
						queryIndex = file.IndexOf("?");
						if (queryIndex>0)
						{
							query = file.Substring(queryIndex+1);
							file = file.Substring(0,queryIndex);
						}
					}
				}
				else if (m.Length < urlAddress.Length)
				{
					url = urlAddress.Substring(m.Length,urlAddress.Length-m.Length);
				}


				// The port is taken from the first colon in the server part, so "host:8080"
				// becomes "host" and port 8080.
				portIndex = url.IndexOf(":");
				if (portIndex>0)
				{
					port = url.Substring(portIndex+1);
					url = url.Substring(0,portIndex);
				}
				else
				{
					// With no explicit port, the well-known default for the scheme is used.
					switch (proto)
					{
						case "ftp://" :
							port="21";
							break;
						case "http://" :
							port="80";
							break;
						default :
							break;
					}
				}
			}//end if(m.Success)
			
			protocol = proto;
			serverAddress =url;
			// Convert.ToInt32 throws FormatException for non-numeric port text such as "host:abc".
			portNumber = port.Length > 0 ? Convert.ToInt32(port) : 0;
			directory = dir;
			fileName= file;
			queryString= query;
		}

	}
}
