// Stand-in for the Xceed libraries, written from the callers: these namespaces are only imported by
// GroupAdministrator (no type of them is used), so each holds one internal placeholder.
namespace Xceed.Grid.Processing { internal static class NamespacePlaceholder { } }
namespace Xceed.Editors.UI { internal static class NamespacePlaceholder { } }
namespace Xceed.UI { internal static class NamespacePlaceholder { } }
namespace Xceed.Utils.Themes { internal static class NamespacePlaceholder { } }
