// Stand-in for the CAD host's managed API: marks a plug-in method as a command of the host's command line.
using System;

namespace EvnoTec.ZaldeLix.Runtime
{
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public sealed class CommandMethodAttribute : Attribute, ICommandLineCallable
    {
        public CommandMethodAttribute(string groupName, string globalName, CommandFlags flags)
        {
            GroupName = groupName;
            GlobalName = globalName;
            Flags = flags;
        }

        public Type ContextMenuExtensionType { get; }
        public CommandFlags Flags { get; private set; }
        public string GlobalName { get; private set; }
        public string GroupName { get; private set; }
        public string HelpFileName { get; }
        public string HelpTopic { get; }
        public string LocalizedNameId { get; }
    }
}
