// Stand-in for the fuzzy database look-up library (Galtarix.Mailroom.Common.DbLookup): settings, a fuzzy
// token search (edit distance) over a CscDatabase's records, its result table and a plain search dialog.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Galtarix.Cascade.Project;

namespace Galtarix.Mailroom.Common.DbLookup
{
    public class SettingsFuzzy
    {
        public bool ImmediateSearch { get; set; }
        public string DialogCaption { get; set; }
        public string ListCaption { get; set; }
        public CscQueryEvalMode QueryEvalMode { get; set; }
        public int MaxResults { get; set; }
        public bool ShowResultsByStep { get; set; }
        public bool OptimizeForPrecision { get; set; }
        public int MaxDisplayResults { get; set; }
        public int MinQuerySizeToAllowSearch { get; set; }
        /// <summary>Names of the columns searched.</summary>
        public string[] DbColumnInfo { get; set; }
        /// <summary>Indexes of the columns shown.</summary>
        public int[] VisibleColumns { get; set; }
        public string ImmediateSearchValueSearchedInAllColumns { get; set; }

        public static string[] SetupColumnInfo(CscDatabase database, string[] searchedColumns) =>
            searchedColumns ?? database.ColumnNames;

        public static int[] GetVisibleColumns(CscDatabase database, int[] visibleColumns) =>
            visibleColumns ?? Enumerable.Range(0, database.ColumnNames.Length).ToArray();
    }

    public class ResultTable
    {
        public ResultTable(string[] columnNames) { ColumnNames = columnNames; }
        public string[] ColumnNames { get; }
        public List<string[]> Rows { get; } = new List<string[]>();
        public List<string> GetRowValues(int row) => Rows[row].ToList();
    }

    public delegate void ShowSearchDialogEventHandler(CscDatabase cscDatabase, SettingsFuzzy settings, ref ResultTable resultTable);

    public class DbLookupFuzzy
    {
        public event ShowSearchDialogEventHandler ShowSearchDialog;

        /// <summary>Runs the immediate search if set, lets the handler of ShowSearchDialog pick, returns its table.</summary>
        public ResultTable ExecuteSearch(CscDatabase database, SettingsFuzzy settings)
        {
            ResultTable result = settings.ImmediateSearch ? Search(database, settings, settings.ImmediateSearchValueSearchedInAllColumns) : null;
            ShowSearchDialog?.Invoke(database, settings, ref result);
            return result;
        }

        /// <summary>The best MaxResults records: each query token scores its most similar field token.</summary>
        public static ResultTable Search(CscDatabase database, SettingsFuzzy settings, string query)
        {
            var tokens = Tokens(query);
            if (settings.QueryEvalMode == CscQueryEvalMode.FIRST_TOKEN) tokens = tokens.Take(1).ToArray();
            var columns = settings.DbColumnInfo.Select(c => Array.IndexOf(database.ColumnNames, c)).ToArray();
            var table = new ResultTable(database.ColumnNames);
            if (tokens.Length == 0) return table;
            table.Rows.AddRange(database.Records
                .Select(r => new { r, fieldTokens = columns.SelectMany(c => Tokens(r.ElementAtOrDefault(c))).ToList() })
                .Select(x => new { x.r, score = tokens.Average(q => x.fieldTokens.Select(t => Similarity(q, t)).DefaultIfEmpty(0).Max()) })
                .Where(x => x.score > 0).OrderByDescending(x => x.score).Take(settings.MaxResults).Select(x => x.r));
            return table;
        }

        static string[] Tokens(string text) =>
            (text ?? "").ToLowerInvariant().Split(new[] { ' ', '\t', ',', ';', '.', '-' }, StringSplitOptions.RemoveEmptyEntries);

        static double Similarity(string a, string b)
        {
            var d = new int[a.Length + 1, b.Length + 1];
            for (int i = 0; i <= a.Length; i++) d[i, 0] = i;
            for (int j = 0; j <= b.Length; j++) d[0, j] = j;
            for (int i = 1; i <= a.Length; i++)
                for (int j = 1; j <= b.Length; j++)
                    d[i, j] = Math.Min(Math.Min(d[i - 1, j] + 1, d[i, j - 1] + 1), d[i - 1, j - 1] + (a[i - 1] == b[j - 1] ? 0 : 1));
            return 1.0 - (double)d[a.Length, b.Length] / Math.Max(a.Length, b.Length);
        }
    }

    public static class DbLookupFuzzyDialog
    {
        /// <summary>Shows the search dialog; OK gives a table whose row 0 is the chosen record, Cancel Nothing.</summary>
        public static ResultTable Show(IWin32Window owner, SettingsFuzzy settings, CscDatabase database, ResultTable resultTable)
        {
            using (var form = new Form { Text = settings.DialogCaption, Size = new Size(640, 420), StartPosition = FormStartPosition.CenterScreen, MinimizeBox = false, MaximizeBox = false, ShowInTaskbar = false })
            {
                var query = new TextBox { Text = settings.ImmediateSearchValueSearchedInAllColumns ?? "", Dock = DockStyle.Fill };
                var search = new Button { Text = "Search", Dock = DockStyle.Right };
                var top = new Panel { Dock = DockStyle.Top, Height = 30, Padding = new Padding(4) };
                top.Controls.AddRange(new Control[] { query, search });
                var list = new ListView { View = View.Details, FullRowSelect = true, MultiSelect = false, HideSelection = false, Dock = DockStyle.Fill };
                foreach (int c in settings.VisibleColumns) list.Columns.Add(database.ColumnNames[c], 120);
                var group = new GroupBox { Text = settings.ListCaption, Dock = DockStyle.Fill };
                group.Controls.Add(list);
                var ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
                var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
                var bottom = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 34 };
                bottom.Controls.AddRange(new Control[] { cancel, ok });
                form.Controls.AddRange(new Control[] { group, top, bottom });
                form.AcceptButton = ok;
                form.CancelButton = cancel;

                var shown = resultTable;
                Action fill = () =>
                {
                    list.Items.Clear();
                    foreach (var r in shown?.Rows.Take(settings.MaxDisplayResults) ?? Enumerable.Empty<string[]>())
                        list.Items.Add(new ListViewItem(settings.VisibleColumns.Select(c => r.ElementAtOrDefault(c) ?? "").ToArray()));
                    if (list.Items.Count > 0) list.Items[0].Selected = true;
                };
                query.TextChanged += (o, e) => search.Enabled = query.Text.Trim().Length >= settings.MinQuerySizeToAllowSearch;
                search.Click += (o, e) => { shown = DbLookupFuzzy.Search(database, settings, query.Text); fill(); };
                search.Enabled = query.Text.Trim().Length >= settings.MinQuerySizeToAllowSearch;
                fill();

                if (form.ShowDialog(owner) != DialogResult.OK || list.SelectedIndices.Count == 0) return null;
                var result = new ResultTable(shown.ColumnNames);
                result.Rows.Add(shown.Rows[list.SelectedIndices[0]]);
                return result;
            }
        }
    }
}

namespace Galtarix.Validation
{
    /// <summary>The project imports this namespace and uses nothing of it.</summary>
    public static class ValidationNamespace { }
}
