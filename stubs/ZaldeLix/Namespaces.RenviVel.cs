// Stand-in for two namespaces of the host's managed API that 008 (RenviVel) only imports: no type or
// member of them is used, so each holds one empty marker that makes the namespace exist.
namespace EvnoTec.ZaldeLix.DataExchange
{
    internal static class NamespaceMarker
    {
    }
}

namespace EvnoTec.ZaldeLix.Windows.Data
{
    internal static class NamespaceMarker
    {
    }
}
