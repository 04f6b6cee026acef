// Stand-in for the CAD host's managed API: a command whose prompt the user cancelled ends as cancelled, which the
// ribbon feeds hear (CommandCancelled).
namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public sealed partial class Document
    {
        // Set when a prompt of the running command was cancelled.
        internal bool m_promptCancelled;

        internal void OnCommandCancelled(string name) { Raise(CommandCancelled, name); }
    }
}
