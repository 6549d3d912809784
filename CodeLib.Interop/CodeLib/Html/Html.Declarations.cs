using System;
using System.Collections;
using System.ComponentModel;

namespace CodeLib.Html
{
	// Declarations of the browser control's event data and of the HTML document object model
	// that Html.cs, Html_RefGen.cs and the VB web tab (WebBrowserHost*.vb, MainForm*.vb) name but
	// no file declared. They carry only the members those files use; the HtmlControl stand-in
	// (stubs/HtmlControl) implements them over a page it has loaded.

	public class BrowserNavigateEventArgs : EventArgs
	{
		public BrowserNavigateEventArgs(string url) { Url = url; }
		public string Url { get; private set; }
	}

	public class BrowserNavigateCancelEventArgs : CancelEventArgs
	{
		public BrowserNavigateCancelEventArgs(string url) { Url = url; }
		public string Url { get; private set; }
	}

	public class BrowserTitleChangeEventArgs : EventArgs
	{
		public BrowserTitleChangeEventArgs(string title) { Title = title; }
		public string Title { get; private set; }
	}

	public class BrowserStatusChangeEventArgs : EventArgs
	{
		public BrowserStatusChangeEventArgs(string text) { Text = text; }
		public string Text { get; private set; }
	}

	public class BrowserProgressChangeEventArgs : EventArgs
	{
		public BrowserProgressChangeEventArgs(int progress, int progressMax) { Progress = progress; ProgressMax = progressMax; }
		public int Progress { get; private set; }
		public int ProgressMax { get; private set; }
	}

	public class BrowserCommandStateChangeEventArgs : EventArgs { }
	public class BrowserContextMenuCancelEventArgs : CancelEventArgs { }
	public class BrowserPropertyChangeEventArgs : EventArgs { }
	public class BrowserTranslateUrlEventArgs : EventArgs { }

	public interface IHTMLElement
	{
		string outerHTML { get; }
		string outerText { get; }
		string innerHTML { get; }
		string innerText { get; }
		IHTMLElement parentElement { get; }
	}

	public interface IHTMLElementCollection : IEnumerable
	{
		int length { get; }
		/// <summary>The elements of this collection with the given tag name.</summary>
		object tags(object tagName);
	}

	public interface IHTMLWindow2
	{
		IHTMLDocument2 document { get; }
	}

	public interface IHTMLDocument2
	{
		IHTMLElement body { get; }
		IHTMLElementCollection all { get; }
		IHTMLElementCollection images { get; }
		string title { get; }
		string charset { get; }
		string domain { get; }
		string url { get; }
		string designMode { get; set; }
	}

	/// <summary>A FRAME or IFRAME element; MainForm.WebBrowser.vb reads it as DispHTMLIFrame.</summary>
	public interface HTMLIFrame : DispHTMLIFrame { }

	public enum OLECMDID
	{
		OLECMDID_SAVEAS = 4,
		OLECMDID_PRINT = 6,
		OLECMDID_PRINTPREVIEW = 7,
		OLECMDID_PAGESETUP = 8
	}

	public enum OLECMDEXECOPT
	{
		OLECMDEXECOPT_PROMPTUSER = 1,
		OLECMDEXECOPT_DONTPROMPTUSER = 2
	}
}
