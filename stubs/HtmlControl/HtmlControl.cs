// Stand-in for CodeLib.Html.HtmlControl, the Internet Explorer ActiveX wrapper that
// WebBrowserHost hosts. It loads a page from a file or over HTTP, keeps its HTML, hands out the
// page as an IHTMLDocument2, shows the page's text read-only, and prints, previews or saves it.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace CodeLib.Html
{
	public class HtmlControl : Control, ISupportInitialize
	{
		private readonly TextBox view = new TextBox();
		private PageDocument page;
		private string address = "";
		private PageSettings pageSettings = new PageSettings();
		private string[] printLines;
		private int printLine;
		private bool border3d = true;

		public event BrowserNavigateCancelEventHandler BeforeNavigate;
		public event BrowserNavigateEventHandler NavigateComplete;
		public event BrowserTitleChangeEventHandler TitleChange;
		public event BrowserStatusTextChangedEventHandler StatusTextChange;
		public event BrowserProgressChangedEventHandler ProgressChange;

		public HtmlControl()
		{
			view.Multiline = true;
			view.ReadOnly = true;
			view.ScrollBars = ScrollBars.Vertical;
			view.BorderStyle = BorderStyle.Fixed3D;
			view.Dock = DockStyle.Fill;
			Controls.Add(view);
		}

		public tagREADYSTATE ReadyState { get; private set; } = tagREADYSTATE.READYSTATE_UNINITIALIZED;

		/// <summary>The loaded page (Nothing before the first page).</summary>
		public IHTMLDocument2 Document { get { return page; } }

		/// <summary>
		/// The HTML of the page; setting it shows that HTML as the page, at the page's address
		/// (about:blank after Clear), so that its relative links still resolve.
		/// </summary>
		public string Html
		{
			get { return page == null ? "" : page.Html; }
			set { Show(new PageDocument(value, page == null || address.Length == 0 ? "about:blank" : page.url, "utf-8")); }
		}

		/// <summary>The inner HTML of the page's body; setting it shows a page with that body.</summary>
		public string Body
		{
			get { return page == null || page.body == null ? "" : page.body.innerHTML; }
			set { Html = "<html><body>" + value + "</body></html>"; }
		}

		public bool AllowInPlaceNavigation { get; set; }
		public bool FlatScrollBars { get; set; }
		public bool ScriptEnabled { get; set; }
		public object ScriptObject { get; set; }
		public AxHost.State OcxState { get; set; }

		public bool Border3d
		{
			get { return border3d; }
			set { border3d = value; view.BorderStyle = value ? BorderStyle.Fixed3D : BorderStyle.FixedSingle; }
		}

		public bool ScrollBarsEnabled
		{
			get { return view.ScrollBars != ScrollBars.None; }
			set { view.ScrollBars = value ? ScrollBars.Vertical : ScrollBars.None; }
		}

		/// <summary>
		/// Loads url (a file path, file: or http: address) and shows it; ReadyState is COMPLETE
		/// when it returns, with an error page shown if the page could not be had.
		/// </summary>
		public void Navigate(string url)
		{
			BrowserNavigateCancelEventArgs before = new BrowserNavigateCancelEventArgs(url);
			if (BeforeNavigate != null) BeforeNavigate(this, before);
			if (before.Cancel) return;
			address = url;
			ReadyState = tagREADYSTATE.READYSTATE_LOADING;
			if (StatusTextChange != null) StatusTextChange(this, new BrowserStatusChangeEventArgs("Opening " + url));
			if (ProgressChange != null) ProgressChange(this, new BrowserProgressChangeEventArgs(0, 100));
			Show(PageDocument.Load(url));
			if (ProgressChange != null) ProgressChange(this, new BrowserProgressChangeEventArgs(100, 100));
			if (NavigateComplete != null) NavigateComplete(this, new BrowserNavigateEventArgs(page.url));
			if (StatusTextChange != null) StatusTextChange(this, new BrowserStatusChangeEventArgs(""));
		}

		/// <summary>Loads are finished when Navigate returns, so Stop only ends a pending one.</summary>
		public void Stop()
		{
			if (ReadyState == tagREADYSTATE.READYSTATE_LOADING) ReadyState = tagREADYSTATE.READYSTATE_COMPLETE;
		}

		/// <summary>Loads the current page again.</summary>
		public void Refresh2()
		{
			if (address.Length > 0) Show(PageDocument.Load(address));
		}

		/// <summary>Shows an empty page.</summary>
		public void Clear()
		{
			address = "";
			Html = "";
		}

		public void ExecWB(OLECMDID cmdID, OLECMDEXECOPT cmdexecopt)
		{
			object none = null;
			ExecWB(cmdID, cmdexecopt, ref none, ref none);
		}

		/// <summary>
		/// PRINT, PRINTPREVIEW and PAGESETUP work on the page's text; SAVEAS writes the page's HTML
		/// to pvaIn or, when prompting, to the file the user picks.
		/// </summary>
		public void ExecWB(OLECMDID cmdID, OLECMDEXECOPT cmdexecopt, ref object pvaIn, ref object pvaOut)
		{
			bool prompt = cmdexecopt != OLECMDEXECOPT.OLECMDEXECOPT_DONTPROMPTUSER;
			switch (cmdID)
			{
				case OLECMDID.OLECMDID_PRINT:
					using (PrintDocument doc = CreatePrintDocument())
					using (PrintDialog dialog = new PrintDialog())
					{
						dialog.Document = doc;
						if (!prompt || dialog.ShowDialog(this) == DialogResult.OK) doc.Print();
					}
					break;
				case OLECMDID.OLECMDID_PRINTPREVIEW:
					using (PrintDocument doc = CreatePrintDocument())
					using (PrintPreviewDialog dialog = new PrintPreviewDialog())
					{
						dialog.Document = doc;
						dialog.ShowDialog(this);
					}
					break;
				case OLECMDID.OLECMDID_PAGESETUP:
					using (PageSetupDialog dialog = new PageSetupDialog())
					{
						dialog.PageSettings = pageSettings;
						dialog.ShowDialog(this);
					}
					break;
				case OLECMDID.OLECMDID_SAVEAS:
					string fileName = pvaIn as string;
					if (prompt || string.IsNullOrEmpty(fileName))
					{
						using (SaveFileDialog dialog = new SaveFileDialog())
						{
							dialog.Filter = "Web page (*.htm;*.html)|*.htm;*.html|All files (*.*)|*.*";
							dialog.FileName = fileName ?? "";
							if (dialog.ShowDialog(this) != DialogResult.OK) return;
							fileName = dialog.FileName;
						}
					}
					File.WriteAllText(fileName, Html, Encoding.GetEncoding(page == null ? "utf-8" : page.charset));
					break;
			}
		}

		/// <summary>Mono's docking leaves the multi-line view one line high, so the view is sized here.</summary>
		protected override void OnLayout(LayoutEventArgs e)
		{
			base.OnLayout(e);
			view.Bounds = ClientRectangle;
		}

		void ISupportInitialize.BeginInit() { }
		void ISupportInitialize.EndInit() { }

		private void Show(PageDocument document)
		{
			string oldTitle = page == null ? null : page.title;
			page = document;
			view.Text = page.body == null ? "" : ((PageElement)page.body).tagName != "FRAMESET" ? page.body.innerText : FramesText(page);
			ReadyState = tagREADYSTATE.READYSTATE_COMPLETE;
			if (TitleChange != null && page.title != oldTitle) TitleChange(this, new BrowserTitleChangeEventArgs(page.title));
		}

		/// <summary>A frameset shows the text of each of its frames, one after another.</summary>
		private static string FramesText(PageDocument document)
		{
			StringBuilder text = new StringBuilder();
			foreach (PageElement frame in ((PageElements)document.all).Tags("FRAME"))
			{
				IHTMLWindow2 window = frame.contentWindow;
				if (window != null && window.document.body != null) text.Append(window.document.body.innerText + "\r\n\r\n");
			}
			return text.ToString().TrimEnd();
		}

		private PrintDocument CreatePrintDocument()
		{
			PrintDocument doc = new PrintDocument();
			doc.DefaultPageSettings = (PageSettings)pageSettings.Clone();
			doc.DocumentName = page == null ? "" : page.title;
			doc.BeginPrint += (s, e) => { printLines = view.Text.Replace("\r\n", "\n").Split('\n'); printLine = 0; };
			doc.PrintPage += PrintPage;
			return doc;
		}

		private void PrintPage(object sender, PrintPageEventArgs e)
		{
			// Mono's printer surface (the one whose clip is empty) measures and draws text in points
			// whatever the page unit: there the page is laid out in points, 0.72 of its hundredths.
			float scale = 1;
			if (e.Graphics.VisibleClipBounds.IsEmpty) { e.Graphics.PageUnit = GraphicsUnit.Point; scale = 0.72f; }
			RectangleF margins = new RectangleF(e.MarginBounds.X * scale, e.MarginBounds.Y * scale, e.MarginBounds.Width * scale, e.MarginBounds.Height * scale);
			float y = margins.Top;
			while (printLine < printLines.Length)
			{
				// Long lines wrap within the margins.
				SizeF size = e.Graphics.MeasureString(printLines[printLine] + " ", Font, (int)margins.Width);
				if (y + size.Height > margins.Bottom && y > margins.Top) break;
				e.Graphics.DrawString(printLines[printLine], Font, Brushes.Black, new RectangleF(margins.Left, y, margins.Width, size.Height));
				y += size.Height;
				printLine++;
			}
			e.HasMorePages = printLine < printLines.Length;
		}
	}
}
