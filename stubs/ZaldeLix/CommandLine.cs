// Stand-in for the CAD host's command line, the start of the program: it loads the plug-in assemblies
// named on its own command line, registers their [CommandMethod]s by global name and runs what is typed.
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;

namespace EvnoTec.ZaldeLix.Runtime
{
    public static class CommandLine
    {
        private static readonly Dictionary<string, MethodInfo> m_Commands = new Dictionary<string, MethodInfo>(StringComparer.OrdinalIgnoreCase);
        private static readonly Dictionary<Type, object> m_Instances = new Dictionary<Type, object>();

        // The host's own commands come first.
        static CommandLine()
        {
            Register(typeof(CommandLine).Assembly);
        }

        public static IEnumerable<string> Commands { get { return m_Commands.Keys; } }

        public static void Load(string path)
        {
            Register(Assembly.LoadFrom(Path.GetFullPath(path)));
        }

        public static void Register(Assembly assembly)
        {
            Type[] types;
            try { types = assembly.GetTypes(); }
            catch (ReflectionTypeLoadException e) { types = Array.FindAll(e.Types, t => t != null); }
            foreach (Type type in types)
                foreach (MethodInfo method in type.GetMethods(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static))
                {
                    // A method whose signature names a library this runtime lacks (e.g. WPF under
                    // Mono) cannot be a command; its attributes cannot even be read.
                    object[] attrs;
                    try { attrs = method.GetCustomAttributes(typeof(CommandMethodAttribute), false); }
                    catch (FileNotFoundException) { continue; }
                    foreach (CommandMethodAttribute attr in attrs)
                        m_Commands[attr.GlobalName] = method;
                }
        }

        // Runs one command as if typed at the prompt; false when the name is unknown.
        public static bool Run(string name)
        {
            MethodInfo method;
            if (!m_Commands.TryGetValue(name.Trim(), out method))
                return false;
            object target = null;
            if (!method.IsStatic && !m_Instances.TryGetValue(method.DeclaringType, out target))
                m_Instances[method.DeclaringType] = target = Activator.CreateInstance(method.DeclaringType, true);
            // The active document hears the command start and end (or its cancelling at a prompt).
            ApplicationServices.Document doc = ApplicationServices.Application.DocumentManager.MdiActiveDocument;
            string commandName = name.Trim();
            if (doc != null)
            {
                doc.m_promptCancelled = false;
                doc.OnCommandWillStart(commandName);
            }
            try
            {
                method.Invoke(target, null);
                if (doc != null && doc.m_promptCancelled)
                    doc.OnCommandCancelled(commandName);
                else if (doc != null)
                    doc.OnCommandEnded(commandName);
            }
            catch (TargetInvocationException e)
            {
                Console.WriteLine("; error: " + e.InnerException.Message);
                if (doc != null)
                    doc.OnCommandFailed(commandName);
            }
            return true;
        }

        // Prompts "Command:" and runs what is read, until QUIT or the end of the input. Waiting at the prompt, the host is idle.
        public static void Loop(TextReader input, TextWriter output)
        {
            while (true)
            {
                ApplicationServices.Application.RaiseIdle();
                output.Write("Command: ");
                output.Flush();
                string line = input.ReadLine();
                if (line == null || line.Trim().Equals("QUIT", StringComparison.OrdinalIgnoreCase))
                    break;
                if (line.Trim().Length == 0)
                    continue;
                if (!Run(line))
                    output.WriteLine("Unknown command \"" + line.Trim().ToUpperInvariant() + "\".");
            }
        }

        public static int Main(string[] args)
        {
            foreach (string path in args)
                Load(path);
            Loop(Console.In, Console.Out);
            return 0;
        }
    }
}
