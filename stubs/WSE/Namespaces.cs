// Stands in for the WSE 3.0 namespaces the clients import without using a type from them.
namespace Microsoft.Web.Services3.Design
{
	internal static class NamespaceMarker { }
}

namespace Microsoft.Web.Services3.Messaging
{
	internal static class NamespaceMarker { }
}

namespace Microsoft.Web.Services3.Security.Tokens
{
	internal static class NamespaceMarker { }
}
