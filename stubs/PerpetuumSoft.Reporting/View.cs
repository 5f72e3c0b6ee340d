// Stand-in for the PerpetuumSoft Reporting viewer (PerpetuumSoft.Reporting.View.ReportViewer), not served
// by any registry: shows the rendered pages of its source with zoom and page modes, and a toolbar whose
// buttons run the actions Print, Export, Save, RefreshReport, Design and Open. Only what 009_TSReport calls.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using PerpetuumSoft.Reporting.Components;
using PerpetuumSoft.Reporting.DOM;
using PerpetuumSoft.Reporting.Export;
using Action = PerpetuumSoft.Reporting.Windows.Forms.Action;

namespace PerpetuumSoft.Reporting.View
{
    public enum ZoomMode { Scale, WholePage, PageWidth }
    public enum ViewMode { SinglePage, ContinuousPage }

    public class Zoom
    {
        public Zoom() : this(ZoomMode.Scale, 1.0) { }
        public Zoom(ZoomMode mode) : this(mode, 1.0) { }
        public Zoom(double scale) : this(ZoomMode.Scale, scale) { }
        public Zoom(ZoomMode mode, double scale) { Mode = mode; Scale = scale; }
        public ZoomMode Mode { get; }
        public double Scale { get; }
    }

    public class ReportViewer : UserControl
    {
        private const int Gap = 10;
        private readonly Dictionary<string, Action> _actions = new Dictionary<string, Action>();
        private readonly ToolStrip _bar = new ToolStrip();
        private readonly StatusStrip _status = new StatusStrip();
        private readonly ToolStripStatusLabel _statusText = new ToolStripStatusLabel();
        private readonly PagePanel _pages;
        private readonly Dictionary<string, ToolStripItem> _buttons = new Dictionary<string, ToolStripItem>();
        private IReportSource _source;
        private Zoom _zoom = new Zoom();
        private ViewMode _viewMode = ViewMode.ContinuousPage;
        private int _pageIndex;

        public ReportViewer()
        {
            _pages = new PagePanel(this) { Dock = DockStyle.Fill };
            _actions["Print"] = new Action("Print", PrintWithDialog);
            _actions["Export"] = new Action("Export", ExportWithDialog);
            _actions["Save"] = new Action("Save", SaveWithDialog);
            _actions["Open"] = new Action("Open", OpenWithDialog);
            _actions["RefreshReport"] = new Action("RefreshReport", () => _source?.RenderDocument());
            _actions["Design"] = new Action("Design", () => (_source as ReportSlot)?.DesignTemplate());
            void button(string key, string text) { var b = new ToolStripButton(text); b.Click += (s, e) => Actions(key).ExecuteAction(); _buttons[key] = b; _bar.Items.Add(b); }
            button("Print", "Drucken");
            button("Export", "Exportieren");
            button("Open", "Öffnen");
            button("Save", "Speichern");
            button("RefreshReport", "Aktualisieren");
            button("Design", "Bearbeiten");
            var prev = new ToolStripButton("◀"); prev.Click += (s, e) => PageIndex = Math.Max(0, PageIndex - 1);
            var next = new ToolStripButton("▶"); next.Click += (s, e) => PageIndex = Math.Min(PageCount - 1, PageIndex + 1);
            _buttons["Navigator"] = prev; _buttons["PageNavigator"] = next;
            _bar.Items.Add(prev); _bar.Items.Add(next);
            var scale = new ToolStripComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
            scale.Items.AddRange(new object[] { "Ganze Seite", "Seitenbreite", "50%", "100%", "150%" });
            scale.SelectedIndexChanged += (s, e) =>
            {
                switch (scale.SelectedIndex)
                {
                    case 0: Zoom = new Zoom(ZoomMode.WholePage); break;
                    case 1: Zoom = new Zoom(ZoomMode.PageWidth); break;
                    default: Zoom = new Zoom(double.Parse(scale.Text.TrimEnd('%')) / 100); break;
                }
            };
            _buttons["Scale"] = scale; _bar.Items.Add(scale);
            _status.Items.Add(_statusText);
            Controls.Add(_pages);
            Controls.Add(_bar);
            Controls.Add(_status);
        }

        public Action Actions(string name) => _actions[name];

        public IReportSource Source
        {
            get => _source;
            set
            {
                if (_source != null) _source.RenderCompleted -= SourceRendered;
                _source = value;
                if (_source != null) _source.RenderCompleted += SourceRendered;
                _pageIndex = 0;
                UpdateView();
            }
        }

        private void SourceRendered(object sender, EventArgs e) => UpdateView();

        public Zoom Zoom { get => _zoom; set { _zoom = value ?? new Zoom(); UpdateView(); } }
        public ViewMode ViewMode { get => _viewMode; set { _viewMode = value; UpdateView(); } }
        public int PageIndex { get => _pageIndex; set { _pageIndex = Math.Max(0, value); UpdateView(); } }
        public Form SplashForm { get; set; }
        public int PageCount => _source?.Document?.Pages.Count ?? 0;

        public bool ShowToolBar { get => _bar.Visible; set => _bar.Visible = value; }
        public bool ShowStatusBar { get => _status.Visible; set => _status.Visible = value; }
        public bool ShowPrint { get => _buttons["Print"].Visible; set => _buttons["Print"].Visible = value; }
        public bool ShowExport { get => _buttons["Export"].Visible; set => _buttons["Export"].Visible = value; }
        public bool ShowDesigner { get => _buttons["Design"].Visible; set => _buttons["Design"].Visible = value; }
        public bool ShowScale { get => _buttons["Scale"].Visible; set => _buttons["Scale"].Visible = value; }
        public bool ShowNavigator { get => _buttons["Navigator"].Visible; set => _buttons["Navigator"].Visible = value; }
        public bool ShowPageNavigator { get => _buttons["PageNavigator"].Visible; set => _buttons["PageNavigator"].Visible = value; }
        public bool ShowOpen { get => _buttons["Open"].Visible; set => _buttons["Open"].Visible = value; }
        public bool ShowSave { get => _buttons["Save"].Visible; set => _buttons["Save"].Visible = value; }

        /// <summary>The scale the pages are drawn at, after the zoom mode is applied to the visible area.</summary>
        public float EffectiveScale
        {
            get
            {
                var doc = _source?.Document;
                if (doc == null || doc.Pages.Count == 0 || _zoom.Mode == ZoomMode.Scale) return (float)_zoom.Scale;
                var p = doc.Pages[0];
                float sw = (_pages.ClientSize.Width - 2 * Gap - SystemInformation.VerticalScrollBarWidth) / p.Width;
                float sh = (_pages.ClientSize.Height - 2 * Gap) / p.Height;
                return Math.Max(0.05f, _zoom.Mode == ZoomMode.PageWidth ? sw : Math.Min(sw, sh));
            }
        }

        private IEnumerable<int> VisiblePages()
        {
            int n = PageCount;
            if (n == 0) return new int[0];
            return _viewMode == ViewMode.SinglePage ? new[] { Math.Min(_pageIndex, n - 1) } : Enumerable.Range(0, n);
        }

        private void UpdateView()
        {
            if (InvokeRequired) { BeginInvoke(new MethodInvoker(UpdateView)); return; }
            var doc = _source?.Document;
            float s = EffectiveScale;
            if (doc != null && doc.Pages.Count > 0)
            {
                var p = doc.Pages[0];
                int count = VisiblePages().Count();
                _pages.AutoScrollMinSize = new Size((int)(p.Width * s) + 2 * Gap, (int)((p.Height * s + Gap) * count) + Gap);
            }
            _statusText.Text = doc == null ? "" : $"Seite {Math.Min(_pageIndex + 1, PageCount)} von {PageCount}";
            _pages.Invalidate();
        }

        protected override void OnResize(EventArgs e) { base.OnResize(e); if (_pages != null) UpdateView(); }

        private void PaintPages(Graphics g)
        {
            var doc = _source?.Document;
            if (doc == null) return;
            float s = EffectiveScale;
            float y = Gap + _pages.AutoScrollPosition.Y;
            foreach (int i in VisiblePages())
            {
                var p = doc.Pages[i];
                var state = g.Save();
                g.TranslateTransform(Gap + _pages.AutoScrollPosition.X, y);
                g.ScaleTransform(s, s);
                g.FillRectangle(Brushes.White, 0, 0, p.Width, p.Height);
                g.DrawRectangle(Pens.DarkGray, 0, 0, p.Width, p.Height);
                doc.PaintPage(i, g);
                g.Restore(state);
                y += p.Height * s + Gap;
            }
        }

        private void PrintWithDialog()
        {
            if (_source?.Document == null) return;
            using (var pd = new Windows.Forms.ReportPrintDocument { Source = _source })
            using (var dlg = new PrintDialog { Document = pd, AllowSomePages = true })
            {
                pd.PrinterSettings.MinimumPage = 1;
                pd.PrinterSettings.MaximumPage = PageCount;
                pd.PrinterSettings.FromPage = 1;
                pd.PrinterSettings.ToPage = PageCount;
                if (dlg.ShowDialog(this) == DialogResult.OK) pd.Print();
            }
        }

        private void ExportWithDialog()
        {
            if (_source?.Document == null) return;
            var filters = ExportFilter.Known();
            using (var dlg = new SaveFileDialog { Filter = string.Join("|", filters.Select(f => f.Description + " (*." + f.GetFilterFileExtension() + ")|*." + f.GetFilterFileExtension())) })
                if (dlg.ShowDialog(this) == DialogResult.OK) filters[dlg.FilterIndex - 1].Export(_source.Document, dlg.FileName, false);
        }

        private void SaveWithDialog()
        {
            if (_source?.Document == null) return;
            using (var dlg = new SaveFileDialog { Filter = "Report (*.rsd)|*.rsd" })
                if (dlg.ShowDialog(this) == DialogResult.OK) File.WriteAllText(dlg.FileName, DocumentSerializer.Save(_source.Document));
        }

        private void OpenWithDialog()
        {
            using (var dlg = new OpenFileDialog { Filter = "Report (*.rsd)|*.rsd" })
                if (dlg.ShowDialog(this) == DialogResult.OK)
                {
                    var slot = new FileReportSlot { FilePath = dlg.FileName, ReportName = Path.GetFileNameWithoutExtension(dlg.FileName) };
                    slot.RenderDocument();
                    Source = slot;
                }
        }

        private class PagePanel : ScrollableControl
        {
            private readonly ReportViewer _owner;
            public PagePanel(ReportViewer owner) { _owner = owner; AutoScroll = true; DoubleBuffered = true; BackColor = Color.Gray; }
            protected override void OnPaint(PaintEventArgs e) { base.OnPaint(e); _owner.PaintPages(e.Graphics); }
            protected override void OnScroll(ScrollEventArgs se) { base.OnScroll(se); Invalidate(); }
        }
    }
}
