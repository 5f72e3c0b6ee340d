// Stand-in for the PerpetuumSoft (SharpShooter) Charts viewer, which no registry serves. Only what
// 009_TSReport calls. The chart definition (ChartStream) is XML of this stand-in's own:
//   <Chart Title="..." Type="Bar|Line" DataSource="name" Category="column" Values="col1;col2" />
// Empty attributes pick the first data source, its first non-numeric column as category and its numeric
// columns as values. The viewer draws bars or lines of the data with System.Drawing.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;

namespace PerpetuumSoft.Charts.Windows.Forms
{
    public class ChartDataSource : Component
    {
        public ChartDataSource() { }
        public ChartDataSource(IContainer container) { container?.Add(this); }
        public object DataSource { get; set; }
        public string DataSourceName { get; set; } = "";
        public string DataMember { get; set; } = "";

        /// <summary>The rows as a table (DataTable, DataView, DataSet with DataMember, or a list of objects).</summary>
        public DataTable GetTable()
        {
            switch (DataSource)
            {
                case DataTable t: return t;
                case DataView v: return v.ToTable();
                case DataSet ds: return string.IsNullOrEmpty(DataMember) ? ds.Tables.Cast<DataTable>().FirstOrDefault() : ds.Tables[DataMember];
                case IEnumerable e when !(e is string):
                    var table = new DataTable();
                    foreach (var item in e)
                    {
                        var props = TypeDescriptor.GetProperties(item);
                        if (table.Columns.Count == 0) foreach (PropertyDescriptor p in props) table.Columns.Add(p.Name, Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType);
                        table.Rows.Add(props.Cast<PropertyDescriptor>().Select(p => p.GetValue(item) ?? DBNull.Value).ToArray());
                    }
                    return table;
                default: return null;
            }
        }
    }

    public class ChartDataSourceCollection : Collection<ChartDataSource>
    {
        public void AddRange(ChartDataSource[] items) { foreach (var i in items) Add(i); }
    }

    /// <summary>What Reload found: categories and one value series per value column.</summary>
    public class ChartData
    {
        public string Title = "";
        public string Type = "Bar";
        public List<string> Categories = new List<string>();
        public List<KeyValuePair<string, double[]>> Series = new List<KeyValuePair<string, double[]>>();
    }

    public class ChartViewer : Control
    {
        private static readonly Color[] Palette = { Color.SteelBlue, Color.IndianRed, Color.SeaGreen, Color.Goldenrod, Color.MediumPurple, Color.DarkCyan };
        private readonly Button _designer = new Button { Text = "Designer…", AutoSize = true, Visible = false };

        public ChartViewer()
        {
            DoubleBuffered = true;
            BackColor = Color.White;
            _designer.Click += (s, e) => RunDesigner();
            Controls.Add(_designer);
        }

        public string ChartStream { get; set; } = "";
        public ChartDataSourceCollection DataSources { get; } = new ChartDataSourceCollection();
        public bool ShowDesigner { get => _designer.Visible; set => _designer.Visible = value; }
        public ChartData Data { get; private set; } = new ChartData();

        /// <summary>Reads the definition and the data again and redraws.</summary>
        public void Reload()
        {
            var data = new ChartData();
            XElement def = null;
            try { if (!string.IsNullOrWhiteSpace(ChartStream)) def = XElement.Parse(ChartStream); }
            catch (System.Xml.XmlException) { }
            string attr(string n) => (string)def?.Attribute(n) ?? "";
            data.Title = attr("Title");
            if (attr("Type") != "") data.Type = attr("Type");
            var source = DataSources.FirstOrDefault(d => d.DataSourceName == attr("DataSource") && d.DataSource != null)
                ?? DataSources.FirstOrDefault(d => d.DataSource != null);
            var table = source?.GetTable();
            if (table != null)
            {
                bool numeric(DataColumn c) => Type.GetTypeCode(c.DataType) >= TypeCode.SByte && Type.GetTypeCode(c.DataType) <= TypeCode.Decimal;
                var cols = table.Columns.Cast<DataColumn>().ToList();
                var cat = cols.FirstOrDefault(c => c.ColumnName == attr("Category")) ?? cols.FirstOrDefault(c => !numeric(c));
                var values = attr("Values") != "" ? attr("Values").Split(';').Where(table.Columns.Contains).Select(n => table.Columns[n]).ToList()
                    : cols.Where(c => c != cat && numeric(c)).ToList();
                var rows = table.Rows.Cast<DataRow>().ToList();
                data.Categories = rows.Select((r, i) => cat == null ? (i + 1).ToString() : Convert.ToString(r[cat])).ToList();
                foreach (var v in values)
                    data.Series.Add(new KeyValuePair<string, double[]>(v.ColumnName, rows.Select(r => r[v] is DBNull ? 0 : Convert.ToDouble(r[v], CultureInfo.InvariantCulture)).ToArray()));
            }
            Data = data;
            Invalidate();
        }

        /// <summary>Edits the chart definition as text; OK applies it and reloads.</summary>
        public void RunDesigner()
        {
            using (var f = new Form { Text = "Chart Designer", Size = new Size(600, 300), StartPosition = FormStartPosition.CenterParent })
            {
                var box = new TextBox { Multiline = true, Dock = DockStyle.Fill, Text = ChartStream, Font = new Font(FontFamily.GenericMonospace, 9) };
                var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
                f.Controls.Add(box); f.Controls.Add(ok); f.AcceptButton = ok;
                if (f.ShowDialog(this) == DialogResult.OK) { ChartStream = box.Text; Reload(); }
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var g = e.Graphics;
            var d = Data;
            var font = Font;
            int top = 10;
            if (d.Title != "") { g.DrawString(d.Title, new Font(font, FontStyle.Bold), Brushes.Black, 10, top); top += 20; }
            if (d.Series.Count == 0 || d.Categories.Count == 0) { g.DrawString("Keine Daten", font, Brushes.Gray, 10, top); return; }
            var plot = new Rectangle(50, top + 10, Math.Max(10, Width - 170), Math.Max(10, Height - top - 50));
            double max = Math.Max(1e-9, d.Series.SelectMany(s => s.Value).DefaultIfEmpty(0).Max());
            g.DrawLine(Pens.Black, plot.Left, plot.Bottom, plot.Right, plot.Bottom);
            g.DrawLine(Pens.Black, plot.Left, plot.Top, plot.Left, plot.Bottom);
            g.DrawString(max.ToString("0.##"), font, Brushes.Black, 2, plot.Top - 6);
            g.DrawString("0", font, Brushes.Black, 30, plot.Bottom - 6);
            float slot = (float)plot.Width / d.Categories.Count;
            for (int c = 0; c < d.Categories.Count; c++)
                g.DrawString(d.Categories[c], font, Brushes.Black, new RectangleF(plot.Left + c * slot, plot.Bottom + 2, slot, 30), new StringFormat { Alignment = StringAlignment.Center });
            for (int s = 0; s < d.Series.Count; s++)
            {
                var color = Palette[s % Palette.Length];
                var vals = d.Series[s].Value;
                var pts = new List<PointF>();
                for (int c = 0; c < vals.Length; c++)
                {
                    float h = (float)(vals[c] / max * plot.Height);
                    if (d.Type.Equals("Line", StringComparison.OrdinalIgnoreCase)) pts.Add(new PointF(plot.Left + (c + 0.5f) * slot, plot.Bottom - h));
                    else
                    {
                        float bw = slot * 0.8f / d.Series.Count;
                        using (var b = new SolidBrush(color)) g.FillRectangle(b, plot.Left + c * slot + slot * 0.1f + s * bw, plot.Bottom - h, bw, h);
                    }
                }
                if (pts.Count > 1) using (var p = new Pen(color, 2)) g.DrawLines(p, pts.ToArray());
                using (var b = new SolidBrush(color)) g.FillRectangle(b, plot.Right + 15, plot.Top + 30 + s * 18, 12, 12);
                g.DrawString(d.Series[s].Key, font, Brushes.Black, plot.Right + 30, plot.Top + 30 + s * 18);
            }
        }

        protected override void OnResize(EventArgs e) { base.OnResize(e); _designer.Location = new Point(Math.Max(0, Width - _designer.Width - 4), 4); Invalidate(); }
    }
}
