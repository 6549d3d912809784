/*
 * Declares delegate signatures for browser events, an enum of command-state values, and a
 * late-bound dispatch interface for an HTML iframe element whose content window and source URL
 * callers read or set by DispId.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace CodeLib.Html
{
	public delegate void BrowserCommandStateChangedEventHandler(object sender, BrowserCommandStateChangeEventArgs e);

	public enum BrowserCommandStates
	{
		UpdateCommands = 0xFFFFFFF,
		NavigateForward = 1,
		NavigateBack = 2
	}

	public delegate void BrowserContextMenuCancelEventHandler(object sender, BrowserContextMenuCancelEventArgs e);

	/// <summary>
	/// Three delegates, for navigate, navigate-error and new-window cancellation, share
	/// BrowserNavigateCancelEventArgs, so one handler method with that signature fits any of them.
	/// </summary>
	public delegate void BrowserNavigateCancelEventHandler(object sender, BrowserNavigateCancelEventArgs e);

	public delegate void BrowserNavigateErrorCancelEventHandler(object sender, BrowserNavigateCancelEventArgs e);

	public delegate void BrowserNavigateEventHandler(object sender, BrowserNavigateEventArgs e);

	public delegate void BrowserNewWindowCancelEventHandler(object sender, BrowserNavigateCancelEventArgs e);

	public delegate void BrowserProgressChangedEventHandler(object sender, BrowserProgressChangeEventArgs e);

	public delegate void BrowserPropertyChangeEventHandler(object sender, BrowserPropertyChangeEventArgs e);

	public delegate void BrowserStatusTextChangedEventHandler(object sender, BrowserStatusChangeEventArgs e);

	public delegate void BrowserTitleChangeEventHandler(object sender, BrowserTitleChangeEventArgs e);

	public delegate void BrowserTranslateUrlEventHandler(object sender, BrowserTranslateUrlEventArgs e);

	/// <summary>
	/// Because the interface is dispatch-only, calls go through Invoke by DispId, so declaring just
	/// contentWindow and src is enough; other members of the element are not reachable here.
	/// </summary>
	[ComImport]
	[System.Runtime.InteropServices.Guid("3050F51B-98B5-11CF-BB82-00AA00BDCE0B")]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[TypeLibType(4112)]
	public interface DispHTMLIFrame
	{
		IHTMLWindow2 contentWindow
		{
			[DispId(-2147415103)]
			get;
		}

		string src
		{
			[return: MarshalAs(UnmanagedType.BStr)]
			[DispId(-2147415112)]
			get;
			[DispId(-2147415112)]
			set;
		}
	}
}
