// Stand-in for the Enterprise Library namespaces the callers import without using a type from them.
namespace Microsoft.Practices.EnterpriseLibrary.Data.Sql
{
    internal static class NamespacePlaceholder { }
}

namespace Microsoft.Practices.EnterpriseLibrary.Common.Configuration
{
    internal static class NamespacePlaceholder { }
}
