// Stand-in for the host's CscDatabase and CscQueryEvalMode (Galtarix.Cascade.Project): a database of
// records with named columns, loaded from a text file: a header line of column names, then one record
// a line, fields separated by ';'.
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Galtarix.Cascade.Project
{
    /// <summary>How a fuzzy query's text is evaluated.</summary>
    public enum CscQueryEvalMode
    {
        /// <summary>Every token of the query is matched.</summary>
        ALL_TOKENS = 0,
        /// <summary>Only the query's first token is matched.</summary>
        FIRST_TOKEN = 1
    }

    public class CscDatabase
    {
        public string[] ColumnNames { get; private set; } = new string[0];
        public List<string[]> Records { get; } = new List<string[]>();

        public void Load(string fileName)
        {
            var lines = File.ReadAllLines(fileName).Where(l => l.Trim().Length > 0).ToList();
            ColumnNames = lines[0].Split(';').Select(c => c.Trim()).ToArray();
            Records.Clear();
            Records.AddRange(lines.Skip(1).Select(l => l.Split(';').Select(f => f.Trim()).ToArray()));
        }
    }
}
