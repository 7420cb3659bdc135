// Stands in for the Crystal Reports viewer (CrystalDecisions.Windows.Forms.CrystalReportViewer): shows a report's title, its formula values and the rows of its data source plainly.
using System;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using CrystalDecisions.CrystalReports.Engine;

namespace CrystalDecisions.Windows.Forms
{
    public class CrystalReportViewer : UserControl
    {
        readonly Label title = new Label { Dock = DockStyle.Top, Height = 32, Font = new Font("Arial", 14, FontStyle.Bold), TextAlign = ContentAlignment.MiddleCenter, Name = "lblTitle" };
        readonly ListBox formulas = new ListBox { Dock = DockStyle.Top, Height = 90, IntegralHeight = false, Name = "lstFormulas" };
        readonly ListView rows = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, GridLines = true, Name = "lvRows" };
        object source;

        public CrystalReportViewer()
        {
            Controls.Add(rows);
            Controls.Add(formulas);
            Controls.Add(title);
        }

        /// <summary>The report shown; setting it fills the title, the formula list ("name: value") and the rows.</summary>
        public object ReportSource
        {
            get => source;
            set { source = value; Fill(); }
        }

        /// <summary>The title, formula lines and row texts on screen.</summary>
        public string ShownTitle => title.Text;
        public string[] ShownFormulas => formulas.Items.Cast<string>().ToArray();
        public string[][] ShownRows => rows.Items.Cast<ListViewItem>().Select(i => i.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text).ToArray()).ToArray();

        public void RefreshReport() => Fill();

        void Fill()
        {
            title.Text = ""; formulas.Items.Clear(); rows.Items.Clear(); rows.Columns.Clear();
            if (!(source is ReportDocument doc) || !doc.IsLoaded) return;
            title.Text = doc.SummaryInfo.ReportTitle;
            foreach (var f in doc.DataDefinition.FormulaFields) formulas.Items.Add(f.Name + ": " + f.Value.Replace("\r", " | ").TrimEnd(' ', '|'));
            var t = doc.DataSource;
            if (t == null) return;
            rows.BeginUpdate();
            foreach (DataColumn c in t.Columns) rows.Columns.Add(c.ColumnName, 100);
            foreach (DataRow r in t.Rows)
            {
                if (r.RowState == DataRowState.Deleted) continue;
                var cells = t.Columns.Cast<DataColumn>().Select(c => Convert.ToString(r[c])).ToArray();
                rows.Items.Add(new ListViewItem(cells.Length > 0 ? cells : new[] { "" }));
            }
            rows.EndUpdate();
        }

        // Looks only: accepted, no effect.
        public int ActiveViewIndex { get; set; }
        public bool ShowLogo { get; set; }
    }
}
