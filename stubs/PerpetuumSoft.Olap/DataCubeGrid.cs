// Stand-in for the PerpetuumSoft OLAP pivot grid (PerpetuumSoft.Olap.Windows.Forms.DataCubeGrid).
// It paints the DataCube's rows (Y dimensions), columns (X dimensions), fact sums and totals, scrolls,
// and offers a context menu to place a field on rows, columns or facts and to hide values (FilterByValue).
// The toolbar switches (export, print, open, save, wizard) are kept as plain flags: this stand-in has no toolbar.
using System;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;

namespace PerpetuumSoft.Olap.Windows.Forms
{
    public class DataCubeGrid : ScrollableControl
    {
        private const int RowHeight = 20;
        private DataCube _source;
        private CubeResult _result;
        private readonly ContextMenuStrip _menu = new ContextMenuStrip();

        public DataCubeGrid()
        {
            DoubleBuffered = true;
            BackColor = Color.White;
            ContextMenuStrip = _menu;
            _menu.Opening += (s, e) => { BuildMenu(); e.Cancel = _menu.Items.Count == 0; };
        }

        public DataCube Source
        {
            get => _source;
            set
            {
                if (_source != null) _source.DataCubeChanged -= SourceChanged;
                _source = value;
                if (_source != null) _source.DataCubeChanged += SourceChanged;
                Recalculate();
            }
        }

        public bool ShowToolBar { get; set; } = true;
        public bool ShowWizard { get; set; } = true;
        public bool ShowExportToExcel { get; set; } = true;
        public bool ShowExportToHtml { get; set; } = true;
        public bool ShowExportToPdf { get; set; } = true;
        public bool ShowPrint { get; set; } = true;
        public bool ShowPrintPreview { get; set; } = true;
        public bool ShowPrintSettings { get; set; } = true;
        public bool ShowOpen { get; set; } = true;
        public bool ShowSave { get; set; } = true;

        private bool _dirty;
        private void SourceChanged(object sender, EventArgs e) { _dirty = true; Invalidate(); }

        /// <summary>The pivot of the source (rows, columns, sums), calculated again after the cube changed.</summary>
        public CubeResult Result
        {
            get { if (_dirty) Recalculate(); return _result; }
        }

        public void Recalculate()
        {
            _dirty = false;
            _result = _source?.Calculate();
            Invalidate();
        }

        private static string KeyText(object[] key) => key.Length == 0 ? "" : string.Join(" / ", key.Select(v => Convert.ToString(v, CultureInfo.CurrentCulture)));

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (_source == null || Result == null) return;
            var g = e.Graphics;
            g.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y);
            var font = Font;
            var yFields = _source.YDimensions.ToList();
            var facts = _source.Facts.ToList();
            int factWidth(int i) => facts.Count > 0 ? facts[i].Width : 80;
            int nf = _result.Facts.Count;
            int yWidth = yFields.Sum(f => f.Width);
            if (yFields.Count == 0) yWidth = 80;
            int header = RowHeight * 2;
            void cell(string s, int x, int y, int w, Brush back, bool right = false)
            {
                var r = new Rectangle(x, y, w, RowHeight);
                g.FillRectangle(back, r);
                g.DrawRectangle(Pens.Gray, r);
                var sf = new StringFormat { Alignment = right ? StringAlignment.Far : StringAlignment.Near, LineAlignment = StringAlignment.Center, Trimming = StringTrimming.EllipsisCharacter };
                g.DrawString(s, font, Brushes.Black, new RectangleF(x + 2, y, w - 4, RowHeight), sf);
            }
            // header: Y captions, then one block per column key with one cell per fact, then totals
            int x0 = 0;
            foreach (var f in yFields) { cell(f.ToString(), x0, 0, f.Width, Brushes.LightSteelBlue); cell("", x0, RowHeight, f.Width, Brushes.LightSteelBlue); x0 += f.Width; }
            if (yFields.Count == 0) { cell("", 0, 0, yWidth, Brushes.LightSteelBlue); cell("", 0, RowHeight, yWidth, Brushes.LightSteelBlue); }
            int x = yWidth;
            var columns = _result.Columns.Select((c, i) => (text: KeyText(c), index: i)).ToList();
            columns.Add(("Gesamt", -1));
            foreach (var c in columns)
            {
                int w = Enumerable.Range(0, nf).Sum(factWidth);
                cell(c.text, x, 0, w, Brushes.LightSteelBlue);
                for (int i = 0; i < nf; i++) { cell(_result.Facts[i], x, RowHeight, factWidth(i), Brushes.Lavender); x += factWidth(i); }
            }
            int y = header;
            var rows = _result.Rows.Select((r, i) => (key: r, index: i)).ToList();
            rows.Add((new object[] { "Gesamt" }, -1));
            foreach (var r in rows)
            {
                x = 0;
                if (r.index < 0 || yFields.Count == 0) cell(r.index < 0 ? "Gesamt" : "", 0, y, yWidth, Brushes.LightSteelBlue);
                else for (int i = 0; i < yFields.Count; i++) { cell(Convert.ToString(r.key[i]), x, y, yFields[i].Width, Brushes.AliceBlue); x += yFields[i].Width; }
                x = yWidth;
                foreach (var c in columns)
                    for (int i = 0; i < nf; i++)
                    {
                        bool total = r.index < 0 || c.index < 0;
                        cell(_result.GetValue(r.index, c.index, i).ToString("#,##0.##", CultureInfo.CurrentCulture), x, y, factWidth(i), total ? Brushes.Beige : Brushes.White, true);
                        x += factWidth(i);
                    }
                y += RowHeight;
            }
            AutoScrollMinSize = new Size(Math.Max(AutoScrollMinSize.Width, x), y);
        }

        private void BuildMenu()
        {
            _menu.Items.Clear();
            if (_source == null) return;
            foreach (var f in _source.AllFields.ToList())
            {
                var item = new ToolStripMenuItem(f.ToString());
                void place(string text, FieldCollection target)
                {
                    var m = new ToolStripMenuItem(text) { Checked = target.Contains(f) };
                    m.Click += (s, e) =>
                    {
                        foreach (var l in new[] { _source.XDimensions, _source.YDimensions, _source.Facts, _source.InactiveFields }) l.Remove(f);
                        target.Add(f);
                        Recalculate();
                    };
                    item.DropDownItems.Add(m);
                }
                place("Zeilen", _source.YDimensions);
                place("Spalten", _source.XDimensions);
                place("Werte", _source.Facts);
                place("Inaktiv", _source.InactiveFields);
                var values = new ToolStripMenuItem("Werte anzeigen");
                var site = new Data.OlapExpressionSite();
                var distinct = (Data.ClientOlapEngine.GetEnumerable(_source.DataSource)?.Cast<object>() ?? Enumerable.Empty<object>())
                    .Select(rec => { site.Record = rec; return Data.ClientOlapEngine.CalculateValue(f, site); })
                    .Where(v => v != null && !(v is DBNull)).Distinct().Take(50).ToList();
                foreach (var v in distinct)
                {
                    var fv = f.Filter as FilterByValue;
                    var m = new ToolStripMenuItem(Convert.ToString(v)) { Checked = fv == null || !fv.IsFiltered(v, null) };
                    m.Click += (s, e) =>
                    {
                        if (!(f.Filter is FilterByValue filter)) f.Filter = filter = new FilterByValue();
                        if (filter.ExcludedValues.ContainsKey(v)) filter.ExcludedValues.Remove(v); else filter.ExcludedValues[v] = v;
                        Recalculate();
                    };
                    values.DropDownItems.Add(m);
                }
                item.DropDownItems.Add(values);
                _menu.Items.Add(item);
            }
        }
    }
}
