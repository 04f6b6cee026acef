// Stand-in for the host's licence server: it grants no edition, whatever is asked.
namespace EvnoTec.ZaldeLix.Runtime
{
    public static class LicenceServer
    {
        // The product authorization: the edition granted, 0 for none. Always 0.
        public static int GetProductAuthorization()
        {
            return 0;
        }
    }
}
