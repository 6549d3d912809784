// Stand-in for the MSHTML document object model (IHTMLDocument2, IHTMLElement,
// IHTMLElementCollection, IHTMLWindow2, HTMLIFrame) that the Internet Explorer control hands out:
// a page loaded from a file or over HTTP and parsed with HtmlAgilityPack.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using HtmlAgilityPack;

namespace CodeLib.Html
{
	public class PageDocument : IHTMLDocument2
	{
		private readonly HtmlDocument dom = new HtmlDocument();
		private readonly string source;
		private readonly string address;
		private readonly string encoding;
		private Dictionary<string, byte[]> parts;

		public PageDocument(string html, string url, string charset)
		{
			source = html ?? "";
			address = url;
			encoding = charset;
			dom.LoadHtml(source);
		}

		/// <summary>
		/// Loads the page at url (a local path, file: or http: address). A page that can't be had
		/// becomes a short error page, as the browser shows one.
		/// </summary>
		public static PageDocument Load(string url)
		{
			if (url == "about:blank") return new PageDocument("<html><body></body></html>", url, "utf-8");
			try
			{
				byte[] data;
				string contentType = "";
				if (File.Exists(url))
				{
					url = new Uri(Path.GetFullPath(url)).AbsoluteUri;
				}
				WebRequest request = WebRequest.Create(url);
				request.Timeout = 30000;
				using (WebResponse response = request.GetResponse())
				using (Stream stream = response.GetResponseStream())
				using (MemoryStream memory = new MemoryStream())
				{
					stream.CopyTo(memory);
					data = memory.ToArray();
					contentType = response.ContentType ?? "";
					url = response.ResponseUri.AbsoluteUri;
				}
				Dictionary<string, byte[]> parts = null;
				if (Regex.IsMatch(Encoding.ASCII.GetString(data, 0, Math.Min(data.Length, 2048)), "^Content-Type:\\s*multipart/related", RegexOptions.Multiline | RegexOptions.IgnoreCase))
				{
					parts = new Dictionary<string, byte[]>();
					data = HtmlPartOf(data, ref contentType, parts);
				}
				return FromBytes(data, contentType, url, parts);
			}
			catch (Exception ex)
			{
				string text = System.Web.HttpUtility.HtmlEncode(ex.Message);
				return new PageDocument("<html><head><title>" + text + "</title></head><body>" + text + "</body></html>", url, "utf-8");
			}
		}

		private static PageDocument FromBytes(byte[] data, string contentType, string url, Dictionary<string, byte[]> parts)
		{
			Match m = Regex.Match(contentType + " " + Encoding.ASCII.GetString(data, 0, Math.Min(data.Length, 2048)), "charset\\s*=\\s*[\"']?([\\w.:-]+)", RegexOptions.IgnoreCase);
			Encoding enc;
			try { enc = m.Success ? Encoding.GetEncoding(m.Groups[1].Value) : Encoding.UTF8; }
			catch (ArgumentException) { enc = Encoding.UTF8; }
			return new PageDocument(enc.GetString(data), url, enc.WebName) { parts = parts };
		}

		/// <summary>
		/// The page of a saved .mht (MHTML) file: its first text/html part, decoded from base64 or
		/// quoted-printable; contentType becomes that part's type. Each part with a
		/// Content-Location goes into parts, where the page's frames are looked up.
		/// </summary>
		private static byte[] HtmlPartOf(byte[] data, ref string contentType, Dictionary<string, byte[]> parts)
		{
			Encoding latin1 = Encoding.GetEncoding(28591);
			string mime = latin1.GetString(data);
			Match boundary = Regex.Match(mime, "boundary=\"?([^\";\r\n]+)", RegexOptions.IgnoreCase);
			if (!boundary.Success) return data;
			byte[] html = null;
			foreach (string part in mime.Split(new[] { "--" + boundary.Groups[1].Value }, StringSplitOptions.None))
			{
				int split = part.IndexOf("\r\n\r\n");
				if (split < 0) continue;
				string headers = part.Substring(0, split);
				string body = part.Substring(split + 4);
				byte[] bytes;
				if (Regex.IsMatch(headers, "Content-Transfer-Encoding:\\s*base64", RegexOptions.IgnoreCase)) bytes = Convert.FromBase64String(body.Trim());
				else if (Regex.IsMatch(headers, "Content-Transfer-Encoding:\\s*quoted-printable", RegexOptions.IgnoreCase))
					bytes = latin1.GetBytes(Regex.Replace(body.Replace("=\r\n", ""), "=([0-9A-Fa-f]{2})", q => ((char)Convert.ToInt32(q.Groups[1].Value, 16)).ToString()));
				else bytes = latin1.GetBytes(body);
				Match location = Regex.Match(headers, "Content-Location:\\s*([^\r\n]+)", RegexOptions.IgnoreCase);
				if (location.Success) parts[location.Groups[1].Value.Trim()] = bytes;
				Match type = Regex.Match(headers, "Content-Type:\\s*(text/html[^\r\n]*)", RegexOptions.IgnoreCase);
				if (html == null && type.Success)
				{
					contentType = type.Groups[1].Value;
					html = bytes;
				}
			}
			return html ?? data;
		}

		/// <summary>A frame's page from the .mht this page came from, or Nothing.</summary>
		internal PageDocument RelatedPage(string source, string target)
		{
			byte[] part;
			if (parts == null || !(parts.TryGetValue(source, out part) || parts.TryGetValue(target, out part))) return null;
			return FromBytes(part, "", target, parts);
		}

		public string Html { get { return source; } }

		

		public IHTMLElement body
		{
			get
			{
				HtmlNode node = dom.DocumentNode.SelectSingleNode("//body") ?? dom.DocumentNode.SelectSingleNode("//frameset");
				return node == null ? null : new PageElement(node, this);
			}
		}

		public IHTMLElementCollection all
		{
			// Each read builds a new list from the parsed page, so the list does not follow later
			// changes; the all collection of MSHTML is live and reflects changes to the document.
			get { return new PageElements(dom.DocumentNode.Descendants().Where(n => n.NodeType == HtmlNodeType.Element).Select(n => new PageElement(n, this))); }
		}

		public IHTMLElementCollection images
		{
			get { return ((PageElements)all).Tags("IMG"); }
		}

		public string title
		{
			get
			{
				HtmlNode node = dom.DocumentNode.SelectSingleNode("//title");
				return node == null ? "" : HtmlEntity.DeEntitize(node.InnerText).Trim();
			}
		}

		public string charset { get { return encoding; } }

		public string domain
		{
			get
			{
				Uri uri;
				return Uri.TryCreate(address, UriKind.Absolute, out uri) && !uri.IsFile ? uri.Host : "";
			}
		}

		public string url { get { return address; } }

		/// <summary>
		/// designMode here only stores the string; in MSHTML, setting it to "On" makes the page
		/// editable.
		/// </summary>
		public string designMode { get; set; } = "Inherit";

		/// <summary>
		/// The text a reader sees: scripts, styles and the head left out, blocks on their own lines.
		/// </summary>
		public static string TextOf(HtmlNode node)
		{
			StringBuilder text = new StringBuilder();
			AppendText(node, text);
			return Regex.Replace(text.ToString(), "[ \t]*\n[ \t\n]*", "\r\n").Trim();
		}

		private static readonly string[] Blocks = { "p", "div", "br", "tr", "li", "h1", "h2", "h3", "h4", "h5", "h6", "table", "pre", "blockquote", "title" };

		private static void AppendText(HtmlNode node, StringBuilder text)
		{
			if (node.NodeType == HtmlNodeType.Text)
			{
				text.Append(Regex.Replace(HtmlEntity.DeEntitize(node.InnerText), "\\s+", " "));
				return;
			}
			if (node.NodeType == HtmlNodeType.Comment || node.Name == "script" || node.Name == "style" || node.Name == "head")
			{
				return;
			}
			bool block = Array.IndexOf(Blocks, node.Name) >= 0;
			if (block) text.Append('\n');
			foreach (HtmlNode child in node.ChildNodes)
			{
				AppendText(child, text);
			}
			if (block) text.Append('\n');
		}
	}

	/// <summary>An element of a loaded page; FRAME and IFRAME elements load their page on demand.</summary>
	public class PageElement : IHTMLElement, HTMLIFrame
	{
		private readonly HtmlNode node;
		private readonly PageDocument owner;

		public PageElement(HtmlNode node, PageDocument owner)
		{
			this.node = node;
			this.owner = owner;
		}

		public string tagName { get { return node.Name.ToUpperInvariant(); } }
		public string outerHTML { get { return node.OuterHtml; } }
		public string innerHTML { get { return node.InnerHtml; } }
		public string outerText { get { return PageDocument.TextOf(node); } }
		public string innerText { get { return PageDocument.TextOf(node); } }

		public IHTMLElement parentElement
		{
			get { return node.ParentNode == null || node.ParentNode.NodeType != HtmlNodeType.Element ? null : new PageElement(node.ParentNode, owner); }
		}

		public string src
		{
			get { return node.GetAttributeValue("src", ""); }
			// Setting src here only changes the attribute, and the new page is loaded at the next
			// contentWindow read; in MSHTML, setting an iframe's src starts the frame's navigation
			// at once.
			set { node.SetAttributeValue("src", value); }
		}

		public IHTMLWindow2 contentWindow
		{
			get
			{
				string source = HtmlEntity.DeEntitize(src);
				if (source.Length == 0) return null;
				Uri baseUri;
				string target = Uri.TryCreate(owner.url, UriKind.Absolute, out baseUri) ? new Uri(baseUri, source).AbsoluteUri : source;
				// Each read of contentWindow loads or parses the frame's page anew and wraps it in
				// a new window, so two reads give different document objects; MSHTML keeps one
				// window per frame.
				return new PageWindow(owner.RelatedPage(source, target) ?? PageDocument.Load(target));
			}
		}
	}

	public class PageWindow : IHTMLWindow2
	{
		private readonly IHTMLDocument2 doc;
		public PageWindow(IHTMLDocument2 document) { doc = document; }
		public IHTMLDocument2 document { get { return doc; } }
	}

	public class PageElements : IHTMLElementCollection
	{
		private readonly List<PageElement> items;

		public PageElements(IEnumerable<PageElement> elements) { items = elements.ToList(); }

		public int length { get { return items.Count; } }

		public object tags(object tagName) { return Tags(Convert.ToString(tagName)); }

		internal PageElements Tags(string tagName)
		{
			return new PageElements(items.Where(e => string.Equals(e.tagName, tagName, StringComparison.OrdinalIgnoreCase)));
		}

		public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
	}
}
