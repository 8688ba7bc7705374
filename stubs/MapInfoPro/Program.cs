// Stand-in for MapInfo Pro the program (the host of the add-ins). It does the host's part only: loads an add-in
// assembly, creates its entry class, calls Initialize with the stand-in host (MapInfo.Types.StandInMapInfoPro) and an
// .mbx path, tells the add-in the loaded programs changed (the SDK runs AddinLoaded on that), runs HandleCommand for
// the command names given, then Unload; after each step it prints what the add-in asked of the host. As MapInfo Pro
// serves its automation object, it also sets the automation stand-in (CynoDor.Interop.MI17's MapInfo.Application)
// running, with the same Eval answers; what the add-in asked through it is printed too.
//
// MapInfoPro.exe <addin.dll> [command ...] [--mbx <path>] [--eval <expression>=<value>] [--function <name>=<value>]
//   --eval      the answer of EvalMapBasicCommand for an expression (besides the host's own SystemInfo values)
//   --function  the answer of the .mbx's MapBasic function (EvaluateMapBasicFunction), e.g. AddIn_Name
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using MapInfo.Types;

namespace MapInfoPro
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length == 0)
            {
                Console.WriteLine("MapInfoPro.exe <addin.dll> [command ...] [--mbx <path>] [--eval <expression>=<value>] [--function <name>=<value>]");
                return 1;
            }

            var addinPath = Path.GetFullPath(args[0]);
            var mbxPath = Path.ChangeExtension(addinPath, ".mbx");
            var commands = new List<string>();
            var host = new StandInMapInfoPro();
            // The host's own facts, as MapInfo Pro 21.0 (build 40, full edition, English) answers SystemInfo().
            host.EvalValues["SystemInfo(19)"] = "2100";
            host.EvalValues["SystemInfo(18)"] = "40";
            host.EvalValues["SystemInfo(3)"] = "2100";
            host.EvalValues["SystemInfo(4)"] = "F";
            host.EvalValues["SystemInfo(23)"] = "en";
            host.EvalValues["SystemInfo(24)"] = "en-US";
            var functions = new Dictionary<string, string>();
            for (var i = 1; i < args.Length; i++)
            {
                if (args[i] == "--mbx") mbxPath = Path.GetFullPath(args[++i]);
                else if (args[i] == "--eval") SetValue(host.EvalValues, args[++i]);
                else if (args[i] == "--function") SetValue(functions, args[++i]);
                else commands.Add(args[i]);
            }

            MapInfo.Application.Start();
            foreach (var e in host.EvalValues) MapInfo.Application.EvalValues[e.Key] = e.Value;

            var assembly = Assembly.LoadFrom(addinPath);
            Type entryType = null;
            Type[] exported;
            try
            {
                exported = assembly.GetExportedTypes();
            }
            catch (ReflectionTypeLoadException e)
            {
                // e.g. under Mono, which has no WPF, the add-in's WPF views cannot be loaded; the other classes can.
                Console.WriteLine($"{assembly.GetName().Name}: some classes cannot be loaded: {e.LoaderExceptions.FirstOrDefault()?.Message}");
                exported = e.Types.Where(t => t != null).ToArray();
            }
            foreach (var type in exported.Where(t => t.IsClass && !t.IsAbstract))
            {
                try
                {
                    if (type.GetMethod("Initialize", new[] { typeof(IMapInfoPro), typeof(string) }) == null) continue;
                    entryType = type;
                    break;
                }
                catch (TypeLoadException e)
                {
                    // e.g. under Mono, which has no WPF, a class holding a WPF element cannot be loaded.
                    Console.WriteLine($"{type.FullName} cannot be loaded: {e.Message}");
                }
            }
            if (entryType == null)
            {
                Console.WriteLine($"{assembly.GetName().Name}: no class with Initialize(IMapInfoPro, string) could be loaded");
                return 2;
            }

            var mbApp = host.RunMapBasicApplication(mbxPath);
            foreach (var f in functions) mbApp.FunctionValues[f.Key] = f.Value;

            Console.WriteLine($"Add-in {entryType.FullName} ({Path.GetFileName(addinPath)}), {Path.GetFileName(mbxPath)}");
            var addin = Activator.CreateInstance(entryType);
            var printed = 0;
            var printedAutomation = 0;
            void Step(string name, Action action)
            {
                Console.WriteLine(name);
                try
                {
                    action();
                }
                catch (Exception e)
                {
                    var inner = e is TargetInvocationException && e.InnerException != null ? e.InnerException : e;
                    Console.WriteLine($"  ! {inner.GetType().Name}: {inner.Message}");
                }
                for (; printed < host.Log.Count; printed++) Console.WriteLine("  " + host.Log[printed]);
                for (; printedAutomation < MapInfo.Application.Log.Count; printedAutomation++) Console.WriteLine("  automation " + MapInfo.Application.Log[printedAutomation]);
            }

            Step("Initialize", () => entryType.GetMethod("Initialize", new[] { typeof(IMapInfoPro), typeof(string) }).Invoke(addin, new object[] { host, mbxPath }));
            Step("ProgramsChanged (AddinLoaded)", () => host.Events.RaiseProgramsChanged());
            var handleCommand = entryType.GetMethod("HandleCommand", new[] { typeof(IMapInfoControl), typeof(string), typeof(string[]) });
            foreach (var command in commands)
            {
                Step("HandleCommand " + command, () =>
                {
                    if (handleCommand == null) throw new MissingMethodException(entryType.Name, "HandleCommand");
                    Console.WriteLine("  returned " + handleCommand.Invoke(addin, new object[] { null, command, new string[0] }));
                });
            }
            Step("Unload", () => entryType.GetMethod("Unload", Type.EmptyTypes)?.Invoke(addin, null));
            return 0;
        }

        private static void SetValue(IDictionary<string, string> values, string assignment)
        {
            var i = assignment.IndexOf('=');
            values[assignment.Substring(0, i)] = assignment.Substring(i + 1);
        }
    }
}
