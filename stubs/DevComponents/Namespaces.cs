// Stand-in for DevComponents: namespaces the callers import without using a type from them. One internal
// placeholder each keeps the `using` lines valid and adds no public names.
namespace DevComponents.AdvTree { internal static class NamespacePlaceholder { } }
namespace DevComponents.DotNetBar.Charts { internal static class NamespacePlaceholder { } }
namespace DevComponents.DotNetBar.SuperGrid { internal static class NamespacePlaceholder { } }
namespace DevComponents.DotNetBar.Rendering { internal static class NamespacePlaceholder { } }
