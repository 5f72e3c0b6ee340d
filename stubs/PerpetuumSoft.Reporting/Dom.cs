// Stand-in for the PerpetuumSoft Reporting component (not served by any registry): the report object model
// (PerpetuumSoft.Reporting.DOM) and the engine that fills a template from data sources and parameters.
// Only what 009_TSReport calls, plus the two plain elements a template needs to show data (TextBox, DataBand).
// Templates are XML of this stand-in's own (see DocumentSerializer): element = control type, attribute =
// [XSerializable] property; "[Field]" and "[Parameters.Name]" in a [ReportBindable] property are bound.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using PerpetuumSoft.Framework.Serialization;
using PerpetuumSoft.Reporting.Rendering;

namespace PerpetuumSoft.Framework.Serialization
{
    /// <summary>Marks a property that is written to and read from the template.</summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class XSerializableAttribute : Attribute { }
}

namespace PerpetuumSoft.Reporting.Rendering
{
    public enum ExceptionMode { Fail = 0, Warning = 1, Ignore = 2 }

    /// <summary>State of one rendering run: the page being filled, the offsets and the current data row.</summary>
    public class Engine
    {
        internal const float Margin = 40;
        private readonly DOM.Document _result;
        private readonly DOM.Page _templatePage;
        internal Func<string, object> DataSourceResolver;
        internal DOM.ParameterCollection Parameters;
        internal Action<Exception> ErrorHandler;
        internal Engine(DOM.Document result, DOM.Page templatePage) { _result = result; _templatePage = templatePage; NewPage(); }

        public DOM.Page ProductionPage { get; private set; }
        public float OffsetY { get; internal set; }
        internal object CurrentRow;

        internal void NewPage()
        {
            ProductionPage = new DOM.Page { Width = _templatePage.Width, Height = _templatePage.Height };
            _result.Pages.Add(ProductionPage);
        }

        private static readonly Regex Token = new Regex(@"\[([^\[\]]+)\]");

        /// <summary>Replaces every [Name] by the current row's field and every [Parameters.Name] by the parameter.</summary>
        internal string Evaluate(string expression) => Token.Replace(expression, m =>
        {
            // Each bracket token is replaced by plain text from a row field or a parameter, and
            // nothing is compiled or run as a script, unlike the library, whose bound expressions
            // are C# or VB.NET script.
            string name = m.Groups[1].Value.Trim();
            object v;
            if (name.StartsWith("Parameters.", StringComparison.OrdinalIgnoreCase))
            {
                var p = Parameters?[name.Substring(11)] ?? throw new InvalidOperationException("Unbekannter Parameter: " + name);
                v = p.Value ?? p.DefaultValue;
            }
            else
            {
                if (CurrentRow == null) throw new InvalidOperationException("Feld außerhalb eines Datenbands: " + name);
                v = FieldValue(CurrentRow, name);
            }
            return v == null || v is DBNull ? "" : Convert.ToString(v, CultureInfo.CurrentCulture);
        });

        internal static object FieldValue(object row, string name)
        {
            switch (row)
            {
                case DataRowView v:
                    if (!v.Row.Table.Columns.Contains(name)) throw new InvalidOperationException("Unbekanntes Feld: " + name);
                    return v[name];
                case DataRow r:
                    if (!r.Table.Columns.Contains(name)) throw new InvalidOperationException("Unbekanntes Feld: " + name);
                    return r[name];
                case IDictionary d: return d[name];
                default:
                    var p = TypeDescriptor.GetProperties(row).Find(name, true) ?? throw new InvalidOperationException("Unbekanntes Feld: " + name);
                    return p.GetValue(row);
            }
        }

        internal static IEnumerable Rows(object source)
        {
            switch (source)
            {
                case null: return new object[0];
                case DataTable t: return t.DefaultView;
                case DataSet ds: return ds.Tables.Count > 0 ? (IEnumerable)ds.Tables[0].DefaultView : new object[0];
                case IListSource ls: return ls.GetList();
                case string s: return new object[] { s };
                case IEnumerable e: return e;
                default: return new[] { source };
            }
        }

        /// <summary>Sets each bound property of the template control from its expression.</summary>
        internal void Bind(DOM.ReportControl control)
        {
            foreach (var b in control.Bindings)
            {
                try
                {
                    var prop = TypeDescriptor.GetProperties(control)[b.Key];
                    string text = Evaluate(b.Value);
                    prop.SetValue(control, prop.PropertyType == typeof(string) ? text : prop.Converter.ConvertFromString(null, CultureInfo.CurrentCulture, text));
                }
                catch (Exception ex) { ErrorHandler(ex); }
            }
        }
    }
}

namespace PerpetuumSoft.Reporting.DOM
{
    /// <summary>Marks a property that may be bound to an expression in the template.</summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class ReportBindableAttribute : Attribute { }

    public class Parameter
    {
        public string Name { get; set; } = "";
        public string ParameterType { get; set; } = "String";
        public object Value { get; set; }
        public string DefaultValue { get; set; } = "";
    }

    public class ParameterCollection : Collection<Parameter>
    {
        public Parameter this[string name] => this.FirstOrDefault(p => string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase));
    }

    public class PaintArguments
    {
        public PaintArguments(Graphics graphics) { Graphics = graphics; }
        public Graphics Graphics { get; }
    }

    public class ReportControlCollection : Collection<ReportControl> { }

    public class ReportControl
    {
        internal static readonly Dictionary<string, Type> Types = new Dictionary<string, Type>(StringComparer.OrdinalIgnoreCase)
        {
            ["TextBox"] = typeof(TextBox), ["DataBand"] = typeof(DataBand), ["Box"] = typeof(Box)
        };

        /// <summary>Makes a control type known to the template loader under its class name.</summary>
        public static void RegisterControlType(Type type) { Types[type.Name] = type; }

        /// <summary>Property name to expression, for the [ReportBindable] properties bound in the template.</summary>
        public Dictionary<string, string> Bindings { get; } = new Dictionary<string, string>();
        public Engine Engine { get; set; }

        [XSerializable] public string Name { get; set; } = "";
        [XSerializable] public float Left { get; set; }
        [XSerializable] public float Top { get; set; }
        [XSerializable] public float Width { get; set; } = 100;
        [XSerializable] public float Height { get; set; } = 20;
        public RectangleF Bounds => new RectangleF(Left, Top, Width, Height);

        public virtual void InitNew() { }

        protected virtual void PopulateProperties(ReportControl production)
        {
            production.Name = Name;
            production.Width = Width;
            production.Height = Height;
        }

        protected void RenderLocation(ReportControl production)
        {
            production.Left = Left;
            production.Top = Top + (Engine?.OffsetY ?? 0);
        }

        public virtual void Render()
        {
            var production = (ReportControl)Activator.CreateInstance(GetType());
            PopulateProperties(production);
            RenderLocation(production);
            Engine.ProductionPage.Controls.Add(production);
        }

        /// <summary>Draws the control in page coordinates.</summary>
        public virtual void Paint(Graphics g) { }

        /// <summary>Text that the table-like export filters take from this control (Nothing: not exported).</summary>
        public virtual string ExportText => null;
    }

    public class Box : ReportControl
    {
        public override void Paint(Graphics g) => PaintContent(new PaintArguments(g), Bounds);
        protected virtual void PaintContent(PaintArguments args, RectangleF contentRectangle) { }
    }

    public class TextBox : Box
    {
        [XSerializable, ReportBindable] public string Text { get; set; } = "";
        [XSerializable] public float FontSize { get; set; } = 10;
        [XSerializable] public bool Bold { get; set; }
        public override string ExportText => Text;

        protected override void PopulateProperties(ReportControl production)
        {
            base.PopulateProperties(production);
            var t = (TextBox)production;
            t.Text = Text; t.FontSize = FontSize; t.Bold = Bold;
        }

        protected override void PaintContent(PaintArguments args, RectangleF r)
        {
            using (var f = new Font("DejaVu Sans", FontSize * 0.75f * 96f / 72f, Bold ? FontStyle.Bold : FontStyle.Regular, GraphicsUnit.Pixel))
                args.Graphics.DrawString(Text, f, Brushes.Black, r);
        }
    }

    /// <summary>Repeats its controls once per row of the named data source, one Height below the other.</summary>
    public class DataBand : ReportControl
    {
        [XSerializable] public string DataSource { get; set; } = "";
        public ReportControlCollection Controls { get; } = new ReportControlCollection();

        public override void Render()
        {
            var source = Engine.DataSourceResolver(DataSource);
            float y = Top + Engine.OffsetY;
            foreach (var row in Engine.Rows(source))
            {
                if (y + Height > Engine.ProductionPage.Height - Engine.Margin)
                {
                    Engine.NewPage();
                    y = Engine.Margin;
                }
                Engine.CurrentRow = row;
                foreach (var c in Controls)
                {
                    c.Engine = Engine;
                    Engine.OffsetY = y;
                    Engine.Bind(c);
                    c.Render();
                }
                y += Height;
            }
            Engine.CurrentRow = null;
            Engine.OffsetY = y - Top - Height;
        }
    }

    public class Page
    {
        [XSerializable] public float Width { get; set; } = 794;
        [XSerializable] public float Height { get; set; } = 1123;
        public ReportControlCollection Controls { get; } = new ReportControlCollection();
    }

    public class PageCollection : Collection<Page> { }

    public class Document
    {
        [XSerializable] public string Name { get; set; } = "";
        [XSerializable] public bool DoublePass { get; set; }
        public PageCollection Pages { get; } = new PageCollection();
        public ParameterCollection Parameters { get; } = new ParameterCollection();

        /// <summary>Fills a new document from this template, the data sources and the parameters.</summary>
        internal Document Render(Func<string, object> dataSources, Action<Exception> onError)
        {
            var result = new Document { Name = Name, DoublePass = DoublePass };
            foreach (var p in Parameters) result.Parameters.Add(p);
            foreach (var page in Pages)
            {
                var engine = new Engine(result, page) { DataSourceResolver = dataSources, Parameters = Parameters, ErrorHandler = onError };
                float grow = 0;
                foreach (var c in page.Controls)
                {
                    c.Engine = engine;
                    engine.OffsetY = grow;
                    engine.Bind(c);
                    c.Render();
                    if (c is DataBand) grow = engine.OffsetY;
                }
            }
            return result;
        }

        /// <summary>Draws one page at the given scale.</summary>
        public void PaintPage(int index, Graphics g)
        {
            foreach (var c in Pages[index].Controls) c.Paint(g);
        }

        /// <summary>Text lines of each page: exported controls grouped by Top and ordered by Left.</summary>
        public List<List<string[]>> GetTextLines() => Pages.Select(p => p.Controls.Where(c => c.ExportText != null)
            .GroupBy(c => Math.Round(c.Top)).OrderBy(g => g.Key)
            .Select(g => g.OrderBy(c => c.Left).Select(c => c.ExportText).ToArray()).ToList()).ToList();
    }

    /// <summary>Reads and writes documents as this stand-in's XML template format.</summary>
    public static class DocumentSerializer
    {
        public static string Save(Document doc)
        {
            var root = new XElement("Document");
            WriteProps(doc, root);
            if (doc.Parameters.Count > 0)
                root.Add(new XElement("Parameters", doc.Parameters.Select(p => new XElement("Parameter",
                    new XAttribute("Name", p.Name ?? ""), new XAttribute("ParameterType", p.ParameterType ?? ""),
                    new XAttribute("DefaultValue", p.DefaultValue ?? "")))));
            foreach (var page in doc.Pages)
            {
                var pe = new XElement("Page");
                WriteProps(page, pe);
                foreach (var c in page.Controls) pe.Add(WriteControl(c));
                root.Add(pe);
            }
            return root.ToString();
        }

        private static XElement WriteControl(ReportControl c)
        {
            var e = new XElement(c.GetType().Name);
            WriteProps(c, e);
            if (c is DataBand band) foreach (var child in band.Controls) e.Add(WriteControl(child));
            return e;
        }

        private static IEnumerable<PropertyDescriptor> Props(object o) =>
            TypeDescriptor.GetProperties(o).Cast<PropertyDescriptor>().Where(p => p.Attributes[typeof(XSerializableAttribute)] != null && !p.IsReadOnly);

        private static void WriteProps(object o, XElement e)
        {
            var bindings = (o as ReportControl)?.Bindings;
            foreach (var p in Props(o))
            {
                if (bindings != null && bindings.TryGetValue(p.Name, out var expr)) { e.SetAttributeValue(p.Name, expr); continue; }
                var v = p.GetValue(o);
                if (v != null) e.SetAttributeValue(p.Name, p.Converter.ConvertToInvariantString(v));
            }
        }

        private static void ReadProps(object o, XElement e)
        {
            foreach (var p in Props(o))
            {
                var a = e.Attribute(p.Name);
                if (a == null) continue;
                if (o is ReportControl rc && p.Attributes[typeof(ReportBindableAttribute)] != null && a.Value.Contains("["))
                    rc.Bindings[p.Name] = a.Value;
                else
                    p.SetValue(o, p.PropertyType == typeof(string) ? a.Value : p.Converter.ConvertFromInvariantString(a.Value));
            }
        }

        private static ReportControl ReadControl(XElement e)
        {
            if (!ReportControl.Types.TryGetValue(e.Name.LocalName, out var t))
                throw new InvalidDataException("Unbekanntes Report-Element: " + e.Name.LocalName);
            var c = (ReportControl)Activator.CreateInstance(t);
            c.InitNew();
            ReadProps(c, e);
            if (c is DataBand band) foreach (var child in e.Elements()) band.Controls.Add(ReadControl(child));
            return c;
        }

        public static Document Load(string xml)
        {
            var root = XElement.Parse(xml);
            var doc = new Document();
            ReadProps(doc, root);
            foreach (var p in root.Elements("Parameters").Elements("Parameter"))
                doc.Parameters.Add(new Parameter { Name = (string)p.Attribute("Name"), ParameterType = (string)p.Attribute("ParameterType") ?? "String", DefaultValue = (string)p.Attribute("DefaultValue") ?? "" });
            foreach (var pe in root.Elements("Page"))
            {
                var page = new Page();
                ReadProps(page, pe);
                foreach (var ce in pe.Elements()) page.Controls.Add(ReadControl(ce));
                doc.Pages.Add(page);
            }
            return doc;
        }
    }
}
