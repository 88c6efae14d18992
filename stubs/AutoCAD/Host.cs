// Stand-in for the AutoCAD program: `mono acad.exe PLUGIN.dll DRAWING.dxf [SAVED.dxf]` opens the
// drawing as the active document, loads the plug-in and runs the [CommandMethod] commands typed at
// "Command: ", then saves the drawing where a second file is named.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.Host
{
    internal static class Program
    {
        private static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine("usage: mono acad.exe PLUGIN.dll DRAWING.dxf [SAVED.dxf]");
                return 2;
            }
            var input = new StreamReader(Console.OpenStandardInput(), new UTF8Encoding(false));
            var output = new StreamWriter(Console.OpenStandardOutput(), new UTF8Encoding(false)) { AutoFlush = true };
            var doc = new Document(Dxf.Read(args[1]), input, output);
            Application.DocumentManager.MdiActiveDocument = doc;

            var commands = new Dictionary<string, MethodInfo>(StringComparer.OrdinalIgnoreCase);
            // The plug-in is loaded at start-up from the command line, unlike AutoCAD, where an
            // assembly is loaded with NETLOAD; a later method reusing a command name replaces the
            // earlier one here.
            foreach (Type type in Assembly.LoadFrom(Path.GetFullPath(args[0])).GetTypes())
                foreach (MethodInfo method in type.GetMethods(BindingFlags.Public | BindingFlags.Instance | BindingFlags.Static))
                    foreach (CommandMethodAttribute command in method.GetCustomAttributes<CommandMethodAttribute>())
                        commands[command.GlobalName] = method;
            var instances = new Dictionary<Type, object>();

            while (true)
            {
                output.Write("\nCommand: ");
                string name = input.ReadLine();
                if (name == null) break;
                name = name.Trim();
                output.WriteLine(name);
                if (name == "") continue;
                if (!commands.TryGetValue(name, out MethodInfo method))
                {
                    output.WriteLine("Unknown command \"" + name.ToUpperInvariant() + "\".");
                    continue;
                }
                try
                {
                    object target = null;
                    if (!method.IsStatic && !instances.TryGetValue(method.DeclaringType, out target))
                        instances[method.DeclaringType] = target = Activator.CreateInstance(method.DeclaringType);
                    method.Invoke(target, null);
                }
                catch (TargetInvocationException e)
                {
                    output.WriteLine("\n" + e.InnerException.GetType().FullName + ": " + e.InnerException.Message);
                }
            }
            if (args.Length > 2) Dxf.Write(doc.Database, args[2]);
            output.WriteLine();
            return 0;
        }
    }
}
