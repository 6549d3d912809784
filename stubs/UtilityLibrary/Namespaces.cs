// Stand-in for the namespaces of the outside UtilityLibrary control library that the program
// imports but uses nothing from: each needs only to exist.
namespace UtilityLibrary.Win32 { internal static class NamespaceMarker { } }
namespace UtilityLibrary.Win32.CommonControls { internal static class NamespaceMarker { } }
namespace UtilityLibrary.MathFunctions { internal static class NamespaceMarker { } }
namespace UtilityLibrary.CommandBarSVR { internal static class NamespaceMarker { } }
namespace UtilityLibrary.Collections { internal static class NamespaceMarker { } }
namespace UtilityLibrary.KeyboardHook { internal static class NamespaceMarker { } }
