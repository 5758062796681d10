// Stands in for the Microsoft report viewer control (Microsoft.Reporting.WinForms.ReportViewer,
// LocalReport, ReportDataSource), which can't be had. It lays out no report definition: it shows
// the rows of the report's data source, which the program computes, as a table under the report's
// name, and prints them (PrintDocument) page by page.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Drawing;
using System.Drawing.Printing;
using System.Linq;
using System.Windows.Forms;

namespace Microsoft.Reporting.WinForms
{
    /// <summary>A named table of rows that a report shows.</summary>
    public class ReportDataSource
    {
        public ReportDataSource(string name, object value)
        {
            Name = name;
            Value = value;
        }

        public string Name { get; set; }
        /// <summary>The rows: a DataTable.</summary>
        public object Value { get; set; }
    }

    public class ReportDataSourceCollection : Collection<ReportDataSource> { }

    /// <summary>The report the viewer shows: its name and its data sources (the first is shown).</summary>
    public class LocalReport
    {
        public string DisplayName { get; set; } = "";
        public ReportDataSourceCollection DataSources { get; } = new ReportDataSourceCollection();

        internal DataTable Table => DataSources.Select(d => d.Value).OfType<DataTable>().FirstOrDefault() ?? new DataTable();
    }

    public class ReportViewer : UserControl
    {
        private readonly Label _title = new Label { Dock = DockStyle.Top, Height = 30, Font = new Font(FontFamily.GenericSansSerif, 12f, FontStyle.Bold), TextAlign = ContentAlignment.MiddleLeft };
        private readonly DataGridView _grid = new DataGridView
        {
            Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false,
            RowHeadersVisible = false, BackgroundColor = Color.White
        };
        private readonly PrintDocument _document = new PrintDocument();
        private int _printRow;
        private int _printPage;

        public ReportViewer()
        {
            var tools = new ToolStrip { Dock = DockStyle.Top, GripStyle = ToolStripGripStyle.Hidden };
            tools.Items.Add(new ToolStripButton("Print...", null, (s, e) => PrintDialog()) { Name = "btnPrint" });
            Controls.Add(_grid);
            Controls.Add(_title);
            Controls.Add(tools);
            _grid.DataBindingComplete += (s, e) => StyleColumns();
            _grid.CellFormatting += (s, e) =>
            {
                if (e.Value is decimal amount) { e.Value = amount.ToString("N2"); e.FormattingApplied = true; }
            };
            _document.BeginPrint += (s, e) => { _printRow = 0; _printPage = 0; };
            _document.PrintPage += PrintPage;
        }

        public LocalReport LocalReport { get; } = new LocalReport();

        /// <summary>The rows shown (and printed) since the last RefreshReport.</summary>
        public DataTable Rows { get; private set; } = new DataTable();

        /// <summary>Shows the report's name and the rows of its data source.</summary>
        public void RefreshReport()
        {
            Rows = LocalReport.Table;
            _title.Text = LocalReport.DisplayName;
            _document.DocumentName = LocalReport.DisplayName;
            _grid.DataSource = Rows;
            StyleColumns();
        }

        // Amounts with two decimals; numbers to the right. (The columns may come only once the
        // grid is shown: DataBindingComplete calls this again.)
        private void StyleColumns()
        {
            foreach (DataGridViewColumn column in _grid.Columns)
            {
                var data = Rows.Columns[column.DataPropertyName] ?? Rows.Columns[column.Name];
                if (data == null || !(data.DataType == typeof(decimal) || data.DataType == typeof(int))) continue;
                column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
                column.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight;
            }
            _grid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells);
            _grid.ClearSelection();
        }

        /// <summary>Asks for a printer and prints the rows.</summary>
        public DialogResult PrintDialog()
        {
            using (var dialog = new PrintDialog { Document = _document, UseEXDialog = true })
            {
                var result = dialog.ShowDialog(FindForm());
                if (result == DialogResult.OK) _document.Print();
                return result;
            }
        }

        private static string CellText(DataColumn column, object value)
        {
            if (value == null || value is DBNull) return "";
            return column.DataType == typeof(decimal) ? ((decimal)value).ToString("N2") : value.ToString();
        }

        // One page, drawn on a 200 dpi image that is printed within the margins (Mono's printer
        // Graphics places text apart from the lines and drops text laid out in a rectangle).
        private void PrintPage(object sender, PrintPageEventArgs e)
        {
            var margins = e.MarginBounds;
            using (var page = new Bitmap(margins.Width * 2, margins.Height * 2))
            {
                page.SetResolution(200f, 200f);
                using (var g = Graphics.FromImage(page))
                {
                    g.ScaleTransform(2f, 2f);
                    g.Clear(Color.White);
                    e.HasMorePages = DrawPage(g, new Rectangle(0, 0, margins.Width, margins.Height));
                }
                e.Graphics.DrawImage(page, margins);
            }
        }

        // The report's name, the column headers, and as many rows as fit; the columns share the
        // page's width in proportion to their widest text. True while rows are left.
        private bool DrawPage(Graphics g, Rectangle bounds)
        {
            using (var font = new Font(FontFamily.GenericSansSerif, 8f))
            using (var bold = new Font(font, FontStyle.Bold))
            using (var titleFont = new Font(FontFamily.GenericSansSerif, 12f, FontStyle.Bold))
            {
                _printPage++;
                float y = bounds.Top;
                g.DrawString(LocalReport.DisplayName + (_printPage > 1 ? " (page " + _printPage + ")" : ""), titleFont, Brushes.Black, bounds.Left, y);
                y += titleFont.GetHeight(g) * 1.5f;
                var columns = Rows.Columns.Cast<DataColumn>().ToList();
                var widths = columns.Select(c => Math.Max(g.MeasureString(c.ColumnName, bold).Width,
                    Rows.Rows.Cast<DataRow>().Select(r => g.MeasureString(CellText(c, r[c]), font).Width).DefaultIfEmpty(0f).Max()) + 8f).ToList();
                var scale = Math.Min(1f, bounds.Width / Math.Max(1f, widths.Sum()));
                var lineHeight = font.GetHeight(g) + 2f;
                DrawLine(g, bold, columns.Select(c => c.ColumnName).ToList(), columns, widths, scale, bounds.Left, y);
                y += lineHeight;
                g.DrawLine(Pens.Black, bounds.Left, y, bounds.Left + widths.Sum() * scale, y);
                y += 2f;
                while (_printRow < Rows.Rows.Count && y + lineHeight <= bounds.Bottom)
                {
                    var row = Rows.Rows[_printRow++];
                    DrawLine(g, font, columns.Select(c => CellText(c, row[c])).ToList(), columns, widths, scale, bounds.Left, y);
                    y += lineHeight;
                }
                return _printRow < Rows.Rows.Count;
            }
        }

        private static void DrawLine(Graphics g, Font font, List<string> texts, List<DataColumn> columns,
            List<float> widths, float scale, float x, float y)
        {
            for (var i = 0; i < texts.Count; i++)
            {
                var numeric = columns[i].DataType == typeof(decimal) || columns[i].DataType == typeof(int);
                var cell = new RectangleF(x, y, widths[i] * scale - 4f, font.GetHeight(g) + 2f);
                using (var format = new StringFormat { Trimming = StringTrimming.EllipsisCharacter, FormatFlags = StringFormatFlags.NoWrap })
                {
                    if (numeric) format.Alignment = StringAlignment.Far;
                    g.DrawString(texts[i], font, Brushes.Black, cell, format);
                }
                x += widths[i] * scale;
            }
        }
    }
}
