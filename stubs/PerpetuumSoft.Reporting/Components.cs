// Stand-in for the PerpetuumSoft Reporting component (not served by any registry): report slots
// (file, inline string, URL), the ReportManager with its data sources and parameter event, actions,
// the print document and a plain template designer (an XML editor). Only what 009_TSReport calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Net;
using System.Windows.Forms;
using PerpetuumSoft.Reporting.DOM;
using PerpetuumSoft.Reporting.Rendering;

namespace PerpetuumSoft.Reporting.Components
{
    public class RenderingErrorEventArgs : EventArgs
    {
        public RenderingErrorEventArgs(Exception exception) { Exception = exception; }
        public Exception Exception { get; }
        public bool Handled { get; set; }
    }
    public delegate void RenderingErrorEventHandler(object sender, RenderingErrorEventArgs e);

    public class GetReportParameterEventArgs : EventArgs
    {
        public GetReportParameterEventArgs(ParameterCollection parameters) { Parameters = parameters; }
        public ParameterCollection Parameters { get; }
    }
    public delegate void GetReportParameterEventHandler(object sender, GetReportParameterEventArgs e);

    public interface IReportSource
    {
        event EventHandler RenderCompleted;
        event RenderingErrorEventHandler RenderingError;
        Document Document { get; }
        Document RenderDocument();
    }

    /// <summary>A named template; RenderDocument fills it with the manager's data sources and parameters.</summary>
    public abstract class ReportSlot : Component, IReportSource
    {
        public event EventHandler RenderCompleted;
        public event RenderingErrorEventHandler RenderingError;

        internal Windows.Forms.ReportManager Manager;
        public string ReportName { get; set; } = "";
        public ExceptionMode ExceptionMode { get; set; }
        public Document Document { get; set; }

        /// <summary>Reads the template.</summary>
        public abstract Document LoadReport();
        /// <summary>Writes the document as template.</summary>
        public abstract void SaveReport(Document document);

        public Document RenderDocument()
        {
            var template = LoadReport();
            if (template.Parameters.Count > 0) Manager?.OnGetReportParameter(template.Parameters);
            Document = template.Render(name => Manager != null && Manager.DataSources.TryGetValue(name, out var o) ? o : null, HandleError);
            RenderCompleted?.Invoke(this, EventArgs.Empty);
            return Document;
        }

        private void HandleError(Exception ex)
        {
            var e = new RenderingErrorEventArgs(ex);
            RenderingError?.Invoke(this, e);
            if (e.Handled || ExceptionMode == ExceptionMode.Ignore) return;
            if (ExceptionMode == ExceptionMode.Fail) throw new InvalidOperationException("Fehler beim Rendern von " + ReportName + ": " + ex.Message, ex);
            System.Diagnostics.Trace.TraceWarning("Report {0}: {1}", ReportName, ex.Message);
        }

        /// <summary>Opens the template in the designer; saving writes it back through SaveReport.</summary>
        public void DesignTemplate()
        {
            using (var f = new Designer.RibbonUI.RibbonDesignerForm())
            {
                f.Designer.DataSourceManager = Manager;
                f.Designer.AttachDocument(this, SafeLoad());
                f.ShowDialog();
            }
        }

        private Document SafeLoad()
        {
            try { return LoadReport(); }
            catch (Exception) { return new Document { Name = ReportName, Pages = { new Page() } }; }
        }
    }

    public class FileReportSlot : ReportSlot
    {
        public string FilePath { get; set; } = "";
        public override Document LoadReport() => DocumentSerializer.Load(File.ReadAllText(FilePath));
        public override void SaveReport(Document document) => File.WriteAllText(FilePath, DocumentSerializer.Save(document));
    }

    public class InlineReportSlot : ReportSlot
    {
        public string DocumentStream { get; set; } = "";
        public override Document LoadReport() => DocumentSerializer.Load(DocumentStream);
        public override void SaveReport(Document document) => DocumentStream = DocumentSerializer.Save(document);
    }

    public class UrlReportSlot : ReportSlot
    {
        public string Url { get; set; } = "";
        public override Document LoadReport()
        {
            var uri = new Uri(Url);
            if (uri.IsFile) return DocumentSerializer.Load(File.ReadAllText(uri.LocalPath));
            using (var wc = new WebClient { Encoding = System.Text.Encoding.UTF8 }) return DocumentSerializer.Load(wc.DownloadString(uri));
        }
        public override void SaveReport(Document document) => throw new NotSupportedException("Ein Report unter einer URL kann nicht gespeichert werden.");
    }
}

namespace PerpetuumSoft.Reporting.Windows.Forms
{
    using PerpetuumSoft.Reporting.Components;

    public class ExecutingEventArgs : EventArgs
    {
        public bool Cancel { get; set; }
    }
    public delegate void ExecutingEventHandler(object sender, ExecutingEventArgs e);

    /// <summary>A named command of a viewer or designer: Executing first, then its own work unless cancelled.</summary>
    public class Action
    {
        private readonly System.Action _work;
        public Action(string name, System.Action work) { Name = name; _work = work; }
        public string Name { get; }
        public event ExecutingEventHandler Executing;
        public void ExecuteAction()
        {
            var e = new ExecutingEventArgs();
            Executing?.Invoke(this, e);
            if (!e.Cancel) _work?.Invoke();
        }
    }

    public class ReportSlotCollection : IEnumerable<ReportSlot>
    {
        private readonly ReportManager _owner;
        private readonly List<ReportSlot> _list = new List<ReportSlot>();
        internal ReportSlotCollection(ReportManager owner) { _owner = owner; }
        public void Add(ReportSlot slot) { slot.Manager = _owner; _list.Add(slot); }
        public ReportSlot this[string name] => _list.FirstOrDefault(s => s.ReportName == name);
        public IEnumerator<ReportSlot> GetEnumerator() => _list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _list.GetEnumerator();
    }

    public class ReportManager : Component
    {
        public ReportManager() { Reports = new ReportSlotCollection(this); }

        public ReportSlotCollection Reports { get; }
        public Dictionary<string, object> DataSources { get; } = new Dictionary<string, object>();
        public event GetReportParameterEventHandler GetReportParameter;

        public string[] GetKnownDataSourceNames() => DataSources.Keys.ToArray();

        internal void OnGetReportParameter(DOM.ParameterCollection parameters) =>
            GetReportParameter?.Invoke(this, new GetReportParameterEventArgs(parameters));
    }

    /// <summary>Prints the rendered pages of its source; with PrintRange SomePages only FromPage..ToPage.</summary>
    public class ReportPrintDocument : PrintDocument
    {
        private int _page;
        private int _last;
        public IReportSource Source { get; set; }
        public new DOM.Document Document => Source?.Document;

        protected override void OnBeginPrint(PrintEventArgs e)
        {
            base.OnBeginPrint(e);
            int count = Document?.Pages.Count ?? 0;
            bool some = PrinterSettings.PrintRange == PrintRange.SomePages;
            _page = some ? Math.Max(PrinterSettings.FromPage - 1, 0) : 0;
            _last = some ? Math.Min(PrinterSettings.ToPage, count) - 1 : count - 1;
        }

        protected override void OnPrintPage(PrintPageEventArgs e)
        {
            base.OnPrintPage(e);
            if (Document == null || _page > _last) { e.HasMorePages = false; return; }
            e.Graphics.PageUnit = GraphicsUnit.Pixel;
            e.Graphics.ScaleTransform(e.Graphics.DpiX / 96f, e.Graphics.DpiY / 96f);
            Document.PaintPage(_page, e.Graphics);
            _page++;
            e.HasMorePages = _page <= _last;
        }
    }
}

namespace PerpetuumSoft.Reporting.Designer.RibbonUI
{
    using PerpetuumSoft.Reporting.Components;
    using Action = PerpetuumSoft.Reporting.Windows.Forms.Action;

    /// <summary>The designer behind the form: the attached slot and document and its actions.</summary>
    public class ReportDesigner
    {
        private readonly Dictionary<string, Action> _actions = new Dictionary<string, Action>();
        internal System.Windows.Forms.TextBox Editor;
        private ReportSlot _slot;
        private Document _document;

        public ReportDesigner()
        {
            _actions["Save"] = new Action("Save", () => _slot?.SaveReport(Document));
        }

        public object DataSourceManager { get; set; }
        public Action Actions(string name) => _actions[name];

        /// <summary>The document as edited so far.</summary>
        public Document Document
        {
            get
            {
                if (Editor != null) _document = DocumentSerializer.Load(Editor.Text);
                return _document;
            }
        }

        public void AttachDocument(IReportSource slot, Document document)
        {
            _slot = slot as ReportSlot;
            _document = document;
            if (Editor != null) Editor.Text = DocumentSerializer.Save(document);
        }
    }

    /// <summary>A plain designer: the template as XML text, with Save and Close.</summary>
    public class RibbonDesignerForm : Form
    {
        public RibbonDesignerForm()
        {
            Text = "Report Designer";
            Size = new Size(800, 600);
            // The template is edited here as raw XML in a single text box with only Save and
            // Close, unlike the library's RibbonDesignerForm, which is a visual designer with a
            // ribbon and a layout surface.
            var editor = new System.Windows.Forms.TextBox { Multiline = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill, Font = new Font(FontFamily.GenericMonospace, 9), WordWrap = false };
            var bar = new ToolStrip();
            bar.Items.Add("Speichern", null, (s, e) =>
            {
                try { Designer.Actions("Save").ExecuteAction(); }
                catch (Exception ex) { MessageBox.Show(this, ex.Message, Text); }
            });
            bar.Items.Add("Schließen", null, (s, e) => Close());
            Controls.Add(editor);
            Controls.Add(bar);
            Designer = new ReportDesigner { Editor = editor };
        }

        public ReportDesigner Designer { get; }
    }
}
