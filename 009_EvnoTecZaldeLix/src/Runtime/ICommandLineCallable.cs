/*
 * Defines combinable command option bits and a read-only interface exposing a command's names,
 * group, help location, flags and context-menu type.
 */
using System;

namespace EvnoTec.ZaldeLix.Runtime
{
    [Flags]
    public enum CommandFlags
    {
        /// <summary>
        /// Modal is zero, so it is simply the absence of every other bit and cannot be detected
        /// with a bit test.
        /// </summary>
        Modal = 0,
        Transparent = 1,
        UsePickSet = 2,
        Redraw = 4,
        NoPerspective = 8,
        NoMultiple = 16,
        NoTileMode = 32,
        NoPaperSpace = 64,
        PlotOnly = 128,
        NoOem = 256,
        Undefined = 512,
        InProgress = 1024,
        Defun = 2048,
        /// <summary>
        /// Bit values jump from 2048 to 65536, and 262144 is unused, so a new member must pick a
        /// bit no other member holds.
        /// </summary>
        NoNewStack = 65536,
        NoInternalLock = 131072,
        DocReadLock = 524288,
        DocExclusiveLock = 1048576,
        Session = 2097152,
        Interruptible = 4194304,
        NoHistory = 8388608,
    }

    public interface ICommandLineCallable
    {
        System.Type ContextMenuExtensionType { get; }
        CommandFlags Flags { get; }
        string GlobalName { get; }
        string GroupName { get; }
        string HelpFileName { get; }
        string HelpTopic { get; }
        string LocalizedNameId { get; }
    }
}
