// Stand-in for the CDO.Message coclass, used to save a web page with its pictures as MHTML:
// CreateMHTMLBody loads the page (a file path, file: or http: address) and the pictures it shows,
// AddRelatedBodyPart adds further resources, and GetStream gives the message as
// multipart/related MIME: the page as text/html, each related part base64 with its
// Content-Location. Only the members the program calls do work.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Linq;
using System.Text.RegularExpressions;
using CodeLib.ADODB;

namespace CodeLib.CDO
{
	public class Message : IMessage
	{
		private readonly List<BodyPart> related = new List<BodyPart>();
		private BodyPart page;
		private string textBody = "";

		public IBodyPart AddRelatedBodyPart(string URL, string Reference, CdoReferenceType ReferenceType, string UserName, string Password)
		{
			BodyPart part = Fetch(URL, UserName, Password);
			part.Header = (ReferenceType == CdoReferenceType.cdoRefTypeLocation ? "Content-Location: " : "Content-ID: ") + Reference;
			related.Add(part);
			return part;
		}

		/// <summary>
		/// Makes the page at URL the HTML body, its text the TextBody, and, unless Flags has
		/// cdoSuppressImages, adds each picture it shows that is not yet a related part.
		/// </summary>
		public void CreateMHTMLBody(string URL, CdoMHTMLFlags Flags = CdoMHTMLFlags.cdoSuppressNone, string UserName = "", string Password = "")
		{
			page = Fetch(URL, UserName, Password);
			page.Header = "Content-Location: " + page.Location;
			string html = HTMLBody;
			textBody = TextOf(html);
			if ((Flags & CdoMHTMLFlags.cdoSuppressImages) != 0) return;
			foreach (Match m in Regex.Matches(html, "<img\\b[^>]*?\\bsrc\\s*=\\s*(?:\"([^\"]*)\"|'([^']*)'|([^\\s>]+))", RegexOptions.IgnoreCase))
			{
				string src = System.Web.HttpUtility.HtmlDecode(m.Groups[1].Value + m.Groups[2].Value + m.Groups[3].Value);
				string location = new Uri(new Uri(page.Location), src).AbsoluteUri;
				if (src.Length == 0 || related.Exists(p => p.Location == location || p.Header.EndsWith(": " + src))) continue;
				try { AddRelatedBodyPart(location, location, CdoReferenceType.cdoRefTypeLocation, UserName, Password); }
				catch (Exception) { }
			}
		}

		/// <summary>The whole message as MIME text in a stream.</summary>
		public _Stream GetStream()
		{
			if (page == null) throw new InvalidOperationException("The message has no body.");
			string boundary = "----=_NextPart_" + Guid.NewGuid().ToString("N");
			StringBuilder mime = new StringBuilder();
			mime.Append("MIME-Version: 1.0\r\nContent-Type: multipart/related;\r\n\ttype=\"text/html\";\r\n\tboundary=\"" + boundary + "\"\r\n\r\nThis is a multi-part message in MIME format.\r\n");
			foreach (BodyPart part in new[] { page }.Concat(related))
			{
				mime.Append("\r\n--" + boundary + "\r\nContent-Type: " + part.ContentMediaType + (part.Charset != null ? "; charset=\"" + part.Charset + "\"" : "") +
					"\r\nContent-Transfer-Encoding: base64\r\n" + part.Header + "\r\n\r\n" + Convert.ToBase64String(part.Data, Base64FormattingOptions.InsertLineBreaks) + "\r\n");
			}
			mime.Append("\r\n--" + boundary + "--\r\n");
			return new ADODB.Stream(Encoding.ASCII.GetBytes(mime.ToString()));
		}

		public string TextBody { get { return textBody; } set { textBody = value; } }

		public string HTMLBody
		{
			get { return page == null ? "" : Encoding.GetEncoding(page.Charset).GetString(page.Data); }
			set { throw new NotSupportedException(); }
		}

		private static BodyPart Fetch(string url, string userName, string password)
		{
			BodyPart part = new BodyPart();
			string contentType = null;
			if (url.StartsWith("file:", StringComparison.OrdinalIgnoreCase)) url = new Uri(url).LocalPath;
			if (File.Exists(url))
			{
				part.Data = File.ReadAllBytes(url);
				part.Location = new Uri(Path.GetFullPath(url)).AbsoluteUri;
			}
			else
			{
				using (WebClient client = new WebClient())
				{
					if (!string.IsNullOrEmpty(userName)) client.Credentials = new NetworkCredential(userName, password);
					part.Data = client.DownloadData(url);
					part.Location = url;
					if (client.ResponseHeaders != null) contentType = client.ResponseHeaders["Content-Type"];
				}
			}
			if (string.IsNullOrEmpty(contentType)) contentType = System.Web.MimeMapping.GetMimeMapping(new Uri(part.Location).AbsolutePath);
			part.ContentMediaType = contentType.Split(';')[0].Trim();
			if (part.ContentMediaType.StartsWith("text/"))
			{
				Match m = Regex.Match(contentType + " " + Encoding.ASCII.GetString(part.Data, 0, Math.Min(part.Data.Length, 2048)), "charset\\s*=\\s*[\"']?([\\w.:-]+)", RegexOptions.IgnoreCase);
				try { part.Charset = Encoding.GetEncoding(m.Success ? m.Groups[1].Value : "utf-8").WebName; }
				catch (ArgumentException) { part.Charset = "utf-8"; }
			}
			return part;
		}

		private static string TextOf(string html)
		{
			string text = Regex.Replace(html, "<(script|style|head)\\b.*?</\\1\\s*>|<!--.*?-->", "", RegexOptions.IgnoreCase | RegexOptions.Singleline);
			text = Regex.Replace(text, "<(br|p|div|tr|li|h[1-6]|table)\\b[^>]*>", "\n", RegexOptions.IgnoreCase);
			text = System.Web.HttpUtility.HtmlDecode(Regex.Replace(text, "<[^>]*>", ""));
			return Regex.Replace(Regex.Replace(text, "[ \t\r]+", " "), " *\n[ \n]*", "\r\n").Trim();
		}

		public IBodyPart AddAttachment(string URL, string UserName, string Password) { throw new NotSupportedException(); }
		public IMessage Forward() { throw new NotSupportedException(); }
		public void Post() { throw new NotSupportedException(); }
		public IMessage PostReply() { throw new NotSupportedException(); }
		public IMessage Reply() { throw new NotSupportedException(); }
		public IMessage ReplyAll() { throw new NotSupportedException(); }
		public void Send() { throw new NotSupportedException(); }
		public object GetInterface(string Interface) { throw new NotSupportedException(); }
		public IBodyParts Attachments { get { throw new NotSupportedException(); } }
		public bool AutoGenerateTextBody { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public string BCC { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public IBodyPart BodyPart { get { throw new NotSupportedException(); } }
		public string CC { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public IConfiguration Configuration { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public IDataSource DataSource { get { throw new NotSupportedException(); } }
		public CdoDSNOptions DSNOptions { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public ADODB.Fields EnvelopeFields { get { throw new NotSupportedException(); } }
		public ADODB.Fields Fields { get { throw new NotSupportedException(); } }
		public string FollowUpTo { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public string From { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public IBodyPart HTMLBodyPart { get { throw new NotSupportedException(); } }
		public string Keywords { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public bool MDNRequested { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public bool MimeFormatted { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public string Newsgroups { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public string Organization { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public DateTime ReceivedTime { get { throw new NotSupportedException(); } }
		public string ReplyTo { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public string Sender { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public DateTime SentOn { get { throw new NotSupportedException(); } }
		public string Subject { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public IBodyPart TextBodyPart { get { throw new NotSupportedException(); } }
		public string To { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
	}

	/// <summary>One part of the message: its bytes, media type, charset and reference header.</summary>
	public class BodyPart : IBodyPart
	{
		internal byte[] Data;
		internal string Location;
		internal string Header;

		public string ContentMediaType { get; set; }
		public string Charset { get; set; }
		public string ContentTransferEncoding { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }

		public IBodyPart AddBodyPart(int Index) { throw new NotSupportedException(); }
		public void SaveToFile(string FileName) { throw new NotSupportedException(); }
		public _Stream GetEncodedContentStream() { throw new NotSupportedException(); }
		public _Stream GetDecodedContentStream() { throw new NotSupportedException(); }
		public _Stream GetStream() { throw new NotSupportedException(); }
		public string GetFieldParameter(string FieldName, string Parameter) { throw new NotSupportedException(); }
		public object GetInterface(string Interface) { throw new NotSupportedException(); }
		public IBodyParts BodyParts { get { throw new NotSupportedException(); } }
		public string ContentClass { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public string ContentClassName { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public IDataSource DataSource { get { throw new NotSupportedException(); } }
		public ADODB.Fields Fields { get { throw new NotSupportedException(); } }
		public string FileName { get { throw new NotSupportedException(); } }
		public IBodyPart Parent { get { throw new NotSupportedException(); } }
	}
}
