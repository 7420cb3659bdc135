// Stands in for the Crystal Reports engine (CrystalDecisions.CrystalReports.Engine): a report read from a plain-text .rpt (first line the title, the rest its comments), its data source and formula texts.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace CrystalDecisions.CrystalReports.Engine
{
    public class SummaryInfo
    {
        public string ReportTitle { get; set; } = "";
        public string ReportComments { get; set; } = "";
    }

    /// <summary>A formula of the report: Text is the formula as the program sets it; Value is what it gives (string literals in ' or ", joined by +, ChrW(n)/Chr(n), numbers).</summary>
    public class FormulaFieldDefinition
    {
        internal FormulaFieldDefinition(string name) { Name = name; }
        public string Name { get; }
        public string FormulaName => "{@" + Name + "}";
        public string Text { get; set; } = "";
        public string Value => Evaluate(Text);

        internal static string Evaluate(string formula)
        {
            var sb = new StringBuilder();
            int i = 0; var s = formula ?? "";
            bool expectTerm = true;
            while (i < s.Length)
            {
                char ch = s[i];
                if (char.IsWhiteSpace(ch)) { i++; continue; }
                if (!expectTerm) { if (ch != '+' && ch != '&') return s; i++; expectTerm = true; continue; }
                if (ch == '\'' || ch == '"')
                {
                    i++;
                    while (true)
                    {
                        if (i >= s.Length) return s;
                        if (s[i] == ch) { if (i + 1 < s.Length && s[i + 1] == ch) { sb.Append(ch); i += 2; continue; } i++; break; }
                        sb.Append(s[i++]);
                    }
                }
                else if (s.Substring(i).StartsWith("ChrW(", StringComparison.OrdinalIgnoreCase) || s.Substring(i).StartsWith("Chr(", StringComparison.OrdinalIgnoreCase))
                {
                    int open = s.IndexOf('(', i), close = s.IndexOf(')', open);
                    if (close < 0 || !int.TryParse(s.Substring(open + 1, close - open - 1).Trim(), out var code)) return s;
                    sb.Append((char)code); i = close + 1;
                }
                else if (char.IsDigit(ch) || ch == '-' || ch == '.')
                {
                    int start = i; i++;
                    while (i < s.Length && (char.IsDigit(s[i]) || s[i] == '.')) i++;
                    sb.Append(s, start, i - start);
                }
                else return s;
                expectTerm = false;
            }
            return sb.ToString();
        }
    }

    public class FormulaFieldDefinitions : IEnumerable<FormulaFieldDefinition>
    {
        readonly List<FormulaFieldDefinition> list = new List<FormulaFieldDefinition>();
        public int Count => list.Count;
        public FormulaFieldDefinition this[int index] => list[index];
        /// <summary>The formula of that name (made on first use; names compare case-insensitively).</summary>
        public FormulaFieldDefinition this[string name]
        {
            get
            {
                var f = list.FirstOrDefault(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase));
                if (f == null) list.Add(f = new FormulaFieldDefinition(name));
                return f;
            }
        }
        internal void Clear() => list.Clear();
        public IEnumerator<FormulaFieldDefinition> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }

    public class DataDefinition
    {
        public FormulaFieldDefinitions FormulaFields { get; } = new FormulaFieldDefinitions();
    }

    public class ReportDocument : IDisposable, ReportSource.IReportSource
    {
        public SummaryInfo SummaryInfo { get; private set; } = new SummaryInfo();
        public DataDefinition DataDefinition { get; } = new DataDefinition();
        /// <summary>The rows handed to SetDataSource (a copy taken then), Nothing before.</summary>
        public DataTable DataSource { get; private set; }
        public string FileName { get; private set; } = "";
        public bool IsLoaded { get; private set; }

        /// <summary>Reads the report file: first line the title, the other lines the comments (joined by CR LF).</summary>
        public void Load(string filename)
        {
            if (!File.Exists(filename)) throw new FileNotFoundException("Load report failed: the report file was not found.", filename);
            var lines = File.ReadAllLines(filename).ToList();
            while (lines.Count > 1 && lines[lines.Count - 1].Trim() == "") lines.RemoveAt(lines.Count - 1);
            SummaryInfo = new SummaryInfo { ReportTitle = lines.Count > 0 ? lines[0].Trim() : "", ReportComments = string.Join("\r\n", lines.Skip(1)) };
            DataDefinition.FormulaFields.Clear();
            DataSource = null;
            FileName = filename;
            IsLoaded = true;
        }
        public void SetDataSource(DataTable table) => DataSource = table?.Copy();
        public void SetDataSource(DataSet dataSet) => SetDataSource(dataSet?.Tables.Count > 0 ? dataSet.Tables[0] : null);
        /// <summary>Lets the report go: it is no longer loaded and keeps no data.</summary>
        public void Close() { IsLoaded = false; DataSource = null; }
        public void Dispose() => Close();
    }
}

namespace CrystalDecisions.ReportSource
{
    /// <summary>What a viewer can show (a ReportDocument).</summary>
    public interface IReportSource { }
}

namespace CrystalDecisions.Shared
{
    /// <summary>Page orientation of a report (the program imports this namespace; nothing here is called).</summary>
    public enum PaperOrientation { DefaultPaperOrientation, Portrait, Landscape }
}
