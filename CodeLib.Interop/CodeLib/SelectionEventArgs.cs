namespace CodeLib
{
	using System;

	// Event data named by the two delegates in AdoEnumsAndEvents.cs; nothing raises them.
	public class SelectionChangedEventArgs : EventArgs { }
	public class ValidationFailedEventArgs : EventArgs { }
}
