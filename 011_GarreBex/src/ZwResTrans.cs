/*
 * Declares the public class ZwResTrans, which has no members.
 */
namespace GarreBex
{
    public class ZwResTrans
    {
    }
}
