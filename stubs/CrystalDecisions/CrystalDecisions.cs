// Stand-in for the Crystal Reports engine and its Windows Forms viewer (CrystalDecisions.*): a report
// template is a text file whose first line is the report's title; the viewer shows that title above
// the rows of the first table of the report's data set.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Windows.Forms;

namespace CrystalDecisions.Shared
{
    public enum OpenReportMethod { OpenReportByDefault, OpenReportByTempCopy }
    public class ExportOptions { }
    public class RequestContext { }
}

namespace CrystalDecisions.ReportSource
{
    using CrystalDecisions.CrystalReports.Engine;
    using CrystalDecisions.Shared;

    public interface ICachedReport
    {
        bool IsCacheable { get; set; }
        bool ShareDBLogonInfo { get; set; }
        TimeSpan CacheTimeOut { get; set; }
        ReportDocument CreateReport();
        string GetCustomizedCacheKey(RequestContext request);
    }

    public static class CachedReportConstants
    {
        public static readonly TimeSpan DEFAULT_TIMEOUT = TimeSpan.FromHours(6);
    }
}

namespace CrystalDecisions.CrystalReports.Engine
{
    using CrystalDecisions.Shared;

    public class Section
    {
        internal Section(string name) { Name = name; }
        public string Name { get; private set; }
    }

    public class ReportDefinition
    {
        private readonly List<Section> m_sections = new List<Section>();
        /// <summary>
        /// This stub always builds five sections named Section1 to Section5, whereas the Crystal
        /// Reports engine takes a report's sections from the loaded report file.
        /// </summary>
        internal ReportDefinition() { for (int i = 1; i <= 5; i++) m_sections.Add(new Section("Section" + i)); }
        public IList<Section> Sections { get { return m_sections; } }
    }

    public class ReportDocument : Component
    {
        private readonly ReportDefinition m_definition = new ReportDefinition();
        internal string Title { get; private set; }
        internal DataSet Data { get; private set; }

        public ReportDefinition ReportDefinition { get { return m_definition; } }

        // Reads the template; a missing file throws FileNotFoundException.
        public void Load(string filename, OpenReportMethod openMethod)
        {
            if (!File.Exists(filename)) filename = filename.Replace('\\', Path.DirectorySeparatorChar);
            var lines = File.ReadAllLines(filename);
            Title = lines.Length > 0 ? lines[0].Trim() : "";
        }

        public void SetDataSource(DataSet dataSet) { Data = dataSet; }

        // The stand-in reads only the data set it is given, so it needs no logon to a database.
        public void SetDatabaseLogon(string user, string password, string server, string database) { }
    }

    public class ReportClass : ReportDocument
    {
        public virtual string ResourceName { get; set; }
        public virtual bool NewGenerator { get; set; }
        public virtual string FullResourceName { get; set; }
    }
}

namespace CrystalDecisions.Windows.Forms
{
    using CrystalDecisions.CrystalReports.Engine;

    public class CrystalReportViewer : UserControl
    {
        private readonly Label m_title = new Label { Dock = DockStyle.Top, Height = 28, TextAlign = System.Drawing.ContentAlignment.MiddleLeft };
        private readonly DataGridView m_grid = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false };
        private object m_source;

        public CrystalReportViewer()
        {
            m_title.Font = new System.Drawing.Font(Font.FontFamily, 12f, System.Drawing.FontStyle.Bold);
            Controls.Add(m_grid);
            Controls.Add(m_title);
        }

        public object ReportSource { get { return m_source; } set { m_source = value; RefreshReport(); } }
        public int ActiveViewIndex { get; set; }
        /// <summary>
        /// These view and toolbar settings are only stored in this stub and change nothing on
        /// screen, while the Crystal Reports viewer uses them to show or hide its toolbar buttons,
        /// group tree and background edge.
        /// </summary>
        public bool DisplayBackgroundEdge { get; set; }
        public bool DisplayGroupTree { get; set; }
        public bool DisplayToolbar { get; set; }
        public bool EnableDrillDown { get; set; }
        public bool ShowCloseButton { get; set; }
        public bool ShowExportButton { get; set; }
        public bool ShowGotoPageButton { get; set; }
        public bool ShowGroupTreeButton { get; set; }
        public bool ShowPageNavigateButtons { get; set; }
        public bool ShowPrintButton { get; set; }
        public bool ShowRefreshButton { get; set; }
        public bool ShowTextSearchButton { get; set; }
        public bool ShowZoomButton { get; set; }

        // Shows the report in ReportSource again: its title, then the rows of its data set's first table.
        public void RefreshReport()
        {
            var report = m_source as ReportDocument;
            m_grid.Rows.Clear();
            m_grid.Columns.Clear();
            m_title.Text = report == null ? "" : report.Title;
            if (report == null || report.Data == null || report.Data.Tables.Count == 0) return;
            DataTable table = report.Data.Tables[0];
            foreach (DataColumn col in table.Columns)
                m_grid.Columns[m_grid.Columns.Add(col.ColumnName, col.ColumnName)].ValueType = col.DataType;
            foreach (DataRow row in table.Rows)
                m_grid.Rows.Add(row.ItemArray);
        }
    }
}
