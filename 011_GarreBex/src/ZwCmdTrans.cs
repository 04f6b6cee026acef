/*
 * Declares the public class ZwCmdTrans, which has no members.
 */
namespace GarreBex
{
    public class ZwCmdTrans
    {
    }
}
