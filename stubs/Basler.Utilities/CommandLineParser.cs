// Stands in for CommandLineParser of the maker's Basler.Utilities library: reads switches such as
// "-f file", "/f file", "--f=file" or "-f:file" from a command line; parser("f") gives the value.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Text.RegularExpressions;

namespace Basler.Utilities
{
    public class CommandLineParser
    {
        readonly Dictionary<string, string> switches = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        public CommandLineParser(ReadOnlyCollection<string> args)
        {
            string pending = null;
            foreach (string arg in args)
            {
                var m = Regex.Match(arg, @"^(?:--|-|/)(\w+)(?:[=:](.*))?$");
                if (m.Success)
                {
                    pending = m.Groups[2].Success ? null : m.Groups[1].Value;
                    switches[m.Groups[1].Value] = m.Groups[2].Success ? m.Groups[2].Value : "";
                }
                else if (pending != null)
                {
                    switches[pending] = arg;
                    pending = null;
                }
            }
        }

        /// <summary>The switch's value ("" for a switch without one), or null when it is absent.</summary>
        public string this[string name] => switches.TryGetValue(name, out string value) ? value : null;
    }
}
