// Stand-in for the product's batch logger (Galtarix.Mailroom.Logger): keeps the log lines in memory, in Entries.
using System.Collections.Generic;

namespace Galtarix.Mailroom.Logger
{
    public enum MethodStartEnd
    {
        None,
        Start,
        End,
        Without
    }

    public static class BatchLogger
    {
        private static readonly List<string> _entries = new List<string>();

        public static string[] Entries
        {
            get { lock (_entries) return _entries.ToArray(); }
        }

        /// <summary>The last argument's meaning in the product's logger is not modelled here.</summary>
        public static void LogDebug(string className, string functionName, string message, MethodStartEnd startEnd = MethodStartEnd.Without, bool option = true) =>
            Add("DEBUG", className, functionName, message, startEnd);

        public static void LogError(string className, string functionName, string message, MethodStartEnd startEnd = MethodStartEnd.None) =>
            Add("ERROR", className, functionName, message, startEnd);

        private static void Add(string level, string className, string functionName, string message, MethodStartEnd startEnd)
        {
            lock (_entries)
                _entries.Add($"{level} {className}.{functionName} {startEnd}: {message}");
        }
    }
}
