namespace CodeLib
{
	using System;

	// Event data named by the two delegates in CymevexWasHere.cs; nothing raises them.
	public class SelectionChangedEventArgs : EventArgs { }
	public class ValidationFailedEventArgs : EventArgs { }
}
