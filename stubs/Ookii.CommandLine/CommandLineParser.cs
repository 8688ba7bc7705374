// Stand-in for Ookii.CommandLine: parses "-name value", "-name:value", "/name value" (Windows), positional values, switches
// (bool / bool? with no value = true) and "key=value" pairs into a Dictionary<string, string>; names and aliases
// match case-insensitively; a missing required argument or a bad value throws CommandLineArgumentException.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;

namespace Ookii.CommandLine
{
    [AttributeUsage(AttributeTargets.Property)]
    public sealed class CommandLineArgumentAttribute : Attribute
    {
        public CommandLineArgumentAttribute() { }
        public CommandLineArgumentAttribute(string argumentName) { ArgumentName = argumentName; }
        public string ArgumentName { get; }
        public int Position { get; set; } = -1;
        public bool IsRequired { get; set; }
        public object DefaultValue { get; set; }
    }

    [AttributeUsage(AttributeTargets.Property, AllowMultiple = true)]
    public sealed class AliasAttribute : Attribute
    {
        public AliasAttribute(string alias) { Alias = alias; }
        public string Alias { get; }
    }

    public class CommandLineArgumentException : Exception
    {
        public CommandLineArgumentException(string message, Exception inner = null) : base(message, inner) { }
    }

    public class WriteUsageOptions
    {
        public bool IncludeDefaultValueInDescription { get; set; }
        public bool IncludeAliasInDescription { get; set; }
    }

    public class CommandLineArgument
    {
        internal PropertyInfo Property;
        internal CommandLineArgumentAttribute Attribute;
        internal List<string> Aliases;
        public string ArgumentName => Attribute.ArgumentName ?? Property.Name;
        public string Description => Property.GetCustomAttribute<DescriptionAttribute>()?.Description ?? "";
        internal bool IsSwitch => Property.PropertyType == typeof(bool) || Property.PropertyType == typeof(bool?);
        internal bool IsDictionary => Property.PropertyType == typeof(Dictionary<string, string>);
    }

    public class ArgumentParsedEventArgs : CancelEventArgs
    {
        public ArgumentParsedEventArgs(CommandLineArgument argument, object value) { Argument = argument; Value = value; }
        public CommandLineArgument Argument { get; }
        public object Value { get; }
    }

    public class CommandLineParser
    {
        private readonly Type _type;
        private readonly List<CommandLineArgument> _arguments;

        public CommandLineParser(Type argumentsType)
        {
            _type = argumentsType;
            _arguments = argumentsType.GetProperties()
                .Select(p => new CommandLineArgument
                {
                    Property = p,
                    Attribute = p.GetCustomAttribute<CommandLineArgumentAttribute>(),
                    Aliases = p.GetCustomAttributes<AliasAttribute>().Select(a => a.Alias).ToList()
                })
                .Where(a => a.Attribute != null).ToList();
        }

        public event EventHandler<ArgumentParsedEventArgs> ArgumentParsed;

        /// <summary>The filled arguments object, or null when a handler of ArgumentParsed cancelled.</summary>
        public object Parse(string[] args)
        {
            var result = Activator.CreateInstance(_type, true);
            var given = new HashSet<CommandLineArgument>();
            var positional = _arguments.Where(a => a.Attribute.Position >= 0).OrderBy(a => a.Attribute.Position).ToList();
            int position = 0;
            for (int i = 0; i < args.Length; i++)
            {
                var arg = args[i];
                CommandLineArgument argument;
                string value = null;
                // "/name" only where '/' starts no path (Windows).
                if (arg.Length > 1 && (arg[0] == '-' || (arg[0] == '/' && Path.DirectorySeparatorChar == '\\')))
                {
                    var name = arg.Substring(1);
                    var colon = name.IndexOf(':');
                    if (colon >= 0) { value = name.Substring(colon + 1); name = name.Substring(0, colon); }
                    argument = _arguments.FirstOrDefault(a => string.Equals(a.ArgumentName, name, StringComparison.OrdinalIgnoreCase)
                                                              || a.Aliases.Any(al => string.Equals(al, name, StringComparison.OrdinalIgnoreCase)))
                               ?? throw new CommandLineArgumentException($"Unknown argument '{name}'.");
                    if (value == null && !argument.IsSwitch)
                    {
                        if (i + 1 >= args.Length)
                            throw new CommandLineArgumentException($"The argument '{argument.ArgumentName}' needs a value.");
                        value = args[++i];
                    }
                }
                else
                {
                    while (position < positional.Count && given.Contains(positional[position])) position++;
                    if (position >= positional.Count)
                        throw new CommandLineArgumentException($"Too many positional arguments: '{arg}'.");
                    argument = positional[position++];
                    value = arg;
                }
                var converted = Set(argument, result, value);
                given.Add(argument);
                var e = new ArgumentParsedEventArgs(argument, converted);
                ArgumentParsed?.Invoke(this, e);
                if (e.Cancel)
                    return null;
            }
            var missing = _arguments.FirstOrDefault(a => a.Attribute.IsRequired && !given.Contains(a));
            if (missing != null)
                throw new CommandLineArgumentException($"The required argument '{missing.ArgumentName}' was not supplied.");
            foreach (var a in _arguments.Where(a => !given.Contains(a) && a.Attribute.DefaultValue != null))
                a.Property.SetValue(result, a.Attribute.DefaultValue);
            return result;
        }

        private static object Set(CommandLineArgument argument, object target, string value)
        {
            var type = argument.Property.PropertyType;
            try
            {
                if (argument.IsDictionary)
                {
                    var eq = value.IndexOf('=');
                    if (eq <= 0)
                        throw new FormatException("key=value expected");
                    var dict = (Dictionary<string, string>)argument.Property.GetValue(target) ?? new Dictionary<string, string>();
                    dict[value.Substring(0, eq)] = value.Substring(eq + 1);
                    argument.Property.SetValue(target, dict);
                    return dict;
                }
                var valueType = Nullable.GetUnderlyingType(type) ?? type;
                object converted = value == null && argument.IsSwitch
                    ? true
                    : TypeDescriptor.GetConverter(valueType).ConvertFromString(null, CultureInfo.InvariantCulture, value);
                argument.Property.SetValue(target, converted);
                return converted;
            }
            catch (Exception ex) when (!(ex is CommandLineArgumentException))
            {
                throw new CommandLineArgumentException($"The value '{value}' is not valid for the argument '{argument.ArgumentName}'.", ex);
            }
        }

        public void WriteUsage(TextWriter writer, int maximumLineLength, WriteUsageOptions options)
        {
            var description = _type.GetCustomAttribute<DescriptionAttribute>()?.Description;
            if (!string.IsNullOrEmpty(description))
                writer.WriteLine(description);
            writer.WriteLine("Usage: " + string.Join(" ", _arguments.Select(a =>
            {
                var text = a.Attribute.Position >= 0 ? $"[-{a.ArgumentName}] <{a.ArgumentName}>" : $"-{a.ArgumentName}" + (a.IsSwitch ? "" : " <value>");
                return a.Attribute.IsRequired ? text : "[" + text + "]";
            })));
            foreach (var a in _arguments)
            {
                var line = "  -" + a.ArgumentName + "  " + a.Description;
                if (options.IncludeAliasInDescription && a.Aliases.Count > 0)
                    line += " Alias: " + string.Join(", ", a.Aliases.Select(al => "-" + al)) + ".";
                if (options.IncludeDefaultValueInDescription && a.Attribute.DefaultValue != null)
                    line += " Default: " + a.Attribute.DefaultValue + ".";
                while (line.Length > maximumLineLength)
                {
                    writer.WriteLine(line.Substring(0, maximumLineLength));
                    line = "      " + line.Substring(maximumLineLength);
                }
                writer.WriteLine(line);
            }
        }
    }
}
