/*
 * Holds the settings for one download on top of the URL parts it inherits: the local folder and
 * file name, login credentials, file size and whether resuming is possible. LocalPathFile and
 * RemotePathFile join the local and inherited remote parts into full paths.
 */
using System;

namespace SharpDownload
{
	public class DownloadInfo:URLComponent{
		private string localPath=string.Empty;
		private string localFileName = string.Empty;
		/// <summary>
		/// Anonymous credentials are used unless UserName and Password are set.
		/// </summary>
		private string username = "anonymous";
		private string password = "anonymous@anonymous.net";
		private long fileSize =0;
		private bool resumeSupported = false;

		public DownloadInfo():base(){}

		public DownloadInfo(string url):base(url){}

		public string LocalPath{
			get{return localPath;}
			set{localPath=value;}
		}

		public string LocalFileName{
			get{return localFileName;}
			set{localFileName=value;}
		}


		public string LocalPathFile{
			get{
				// Adds a trailing backslash to the stored local path, so it changes the field on
				// first read. An empty path stays empty, so the file name alone is returned.
				if (localPath.Length>0 && localPath.Substring(localPath.Length-1,1)!="\\")
				{localPath +="\\";}
				// With no local name set, the file name taken from the URL is used.
				if (localFileName.Length==0)
				{return localPath +FileName;}
				else
				{return localPath+localFileName;}
      
			}
		}

		public long FileSize{
			get{return fileSize;}
			set{
				// A negative value resets the stored size to zero before throwing, so the earlier
				// size is lost even though the set fails.
				if (value<0)
				{
					fileSize=0;
					throw(new ApplicationException("Cannot set file size less than zero."));
				}
				else
				{
					fileSize=value;
				}
			}
		}

		public string UserName{
			get{return username;}
			set{username = value;}
		}

		public string Password{
			get{return password;}
			set{password = value;}
		}

		public bool ResumeSupported{
			get{return resumeSupported;}
			set{resumeSupported=value;}
		}

		public string RemotePathFile
		{
			// Remote parts are joined with a forward slash, unlike the backslash used for the
			// local path.
			get{return Directory + "/"+FileName;}
		}

	}
}
