// Stand-in for the PerpetuumSoft Reporting export filters (not served by any registry). Each filter writes
// a real file from a rendered document: CSV, HTML, RTF, PDF and SpreadsheetML by hand, XLS and XLSX with NPOI,
// BMP/JPG/PNG with System.Drawing. Table-like formats take the text controls line by line (same Top = one
// line, ordered by Left). XPS is not written by this stand-in. Only what 009_TSReport calls.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Windows.Forms;
using PerpetuumSoft.Reporting.DOM;

namespace PerpetuumSoft.Reporting.Export
{
    public class ExtraParameters { }

    public abstract class ExportFilter : Component
    {
        protected ExportFilter() { }
        protected ExportFilter(IContainer container) { container?.Add(this); }
        public ExtraParameters ExtraParameters { get; set; } = new ExtraParameters();
        public abstract string GetFilterFileExtension();
        public virtual string Description => GetFilterFileExtension().ToUpperInvariant();

        /// <summary>Writes the document to the file; with showDialog the target is confirmed in a save dialog first.</summary>
        public void Export(Document document, string fileName, bool showDialog)
        {
            if (showDialog)
            {
                using (var dlg = new SaveFileDialog { FileName = fileName, Filter = Description + "|*." + GetFilterFileExtension() })
                {
                    if (dlg.ShowDialog() != DialogResult.OK) return;
                    fileName = dlg.FileName;
                }
            }
            Write(document, fileName);
        }

        protected abstract void Write(Document document, string fileName);

        protected static IEnumerable<string[]> Lines(Document d) => d.GetTextLines().SelectMany(p => p);

        /// <summary>The filters the viewer's export button offers.</summary>
        internal static List<ExportFilter> Known() => new List<ExportFilter>
        {
            new Pdf.PdfExportFilter(), new OpenXML.ExcelExportFilter(), new Excel.ExcelExportFilter(), new Csv.CsvExportFilter(),
            new Html.HtmlExportFilter(), new Rtf.RtfExportFilter(), new ExcelXml.ExcelXmlExportFilter(),
            new Graph.GraphExportFilter(ImageFormat.Png, "png")
        };

        internal static void WriteWorkbook(NPOI.SS.UserModel.IWorkbook wb, Document d, string fileName, bool onePage)
        {
            var pages = d.GetTextLines();
            var sheet = wb.CreateSheet("Seite 1");
            int r = 0, n = 1;
            foreach (var page in pages)
            {
                if (!onePage && r > 0) { sheet = wb.CreateSheet("Seite " + ++n); r = 0; }
                foreach (var line in page)
                {
                    var row = sheet.CreateRow(r++);
                    for (int i = 0; i < line.Length; i++)
                    {
                        var cell = row.CreateCell(i);
                        if (double.TryParse(line[i], NumberStyles.Number, CultureInfo.CurrentCulture, out var v)) cell.SetCellValue(v);
                        else cell.SetCellValue(line[i]);
                    }
                }
            }
            using (var fs = File.Create(fileName)) wb.Write(fs);
        }
    }
}

namespace PerpetuumSoft.Reporting.Export.Tracing
{
    public enum SheetSplittingOptions { OnePage, SheetSplitting }
}

namespace PerpetuumSoft.Reporting.Export.Csv
{
    public class CsvExportFilter : ExportFilter
    {
        public CsvExportFilter() { }
        public CsvExportFilter(IContainer container) : base(container) { }
        public override string GetFilterFileExtension() => "csv";
        protected override void Write(Document d, string fileName)
        {
            string q(string s) => s.IndexOfAny(new[] { ';', '"', '\n', '\r' }) >= 0 ? "\"" + s.Replace("\"", "\"\"") + "\"" : s;
            File.WriteAllLines(fileName, Lines(d).Select(l => string.Join(";", l.Select(q))), Encoding.UTF8);
        }
    }
    public class CsvExportFilterFactory
    {
        public static CsvExportFilterFactory Factory { get; } = new CsvExportFilterFactory();
        public ExportFilter CreateFilter() => new CsvExportFilter();
    }
}

namespace PerpetuumSoft.Reporting.Export.Html
{
    public enum ImagesFormat { Png, Jpeg, Gif }

    public class HtmlExportFilter : ExportFilter
    {
        public HtmlExportFilter() { }
        public HtmlExportFilter(IContainer container) : base(container) { }
        /// <summary>
        /// ImagesFormat and ImagesResolution are never read, because this stub writes the text of
        /// each line as a plain table and puts no images in the HTML, unlike the library, which
        /// also exports the report's pictures.
        /// </summary>
        public ImagesFormat ImagesFormat { get; set; } = ImagesFormat.Png;
        public int ImagesResolution { get; set; } = 96;
        public override string GetFilterFileExtension() => "html";
        protected override void Write(Document d, string fileName)
        {
            var sb = new StringBuilder("<!DOCTYPE html>\n<html><head><meta charset=\"utf-8\"><title>")
                .Append(WebUtility.HtmlEncode(d.Name)).Append("</title></head><body>\n");
            foreach (var page in d.GetTextLines())
            {
                sb.Append("<table border=\"1\" cellspacing=\"0\">\n");
                foreach (var line in page)
                    sb.Append("<tr>").Append(string.Concat(line.Select(c => "<td>" + WebUtility.HtmlEncode(c) + "</td>"))).Append("</tr>\n");
                sb.Append("</table>\n<hr>\n");
            }
            File.WriteAllText(fileName, sb.Append("</body></html>\n").ToString(), Encoding.UTF8);
        }
    }
    public class HtmlExportFilterFactory
    {
        public static HtmlExportFilterFactory Factory { get; } = new HtmlExportFilterFactory();
        public ExportFilter CreateFilter() => new HtmlExportFilter();
    }
}

namespace PerpetuumSoft.Reporting.Export.Rtf
{
    public class RtfExportFilter : ExportFilter
    {
        public RtfExportFilter() { }
        public RtfExportFilter(IContainer container) : base(container) { }
        public override string GetFilterFileExtension() => "rtf";
        private static string Esc(string s) => string.Concat(s.Select(c => c == '\\' || c == '{' || c == '}' ? "\\" + c : c > 127 ? "\\u" + (short)c + "?" : c.ToString()));
        protected override void Write(Document d, string fileName)
        {
            var sb = new StringBuilder(@"{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0\fs20 ");
            var pages = d.GetTextLines();
            for (int p = 0; p < pages.Count; p++)
            {
                if (p > 0) sb.Append(@"\page ");
                foreach (var line in pages[p]) sb.Append(string.Join(@"\tab ", line.Select(Esc))).Append(@"\par ").Append('\n');
            }
            File.WriteAllText(fileName, sb.Append('}').ToString(), Encoding.ASCII);
        }
    }
    public class RtfExportFilterFactory
    {
        public static RtfExportFilterFactory Factory { get; } = new RtfExportFilterFactory();
        public ExportFilter CreateFilter() => new RtfExportFilter();
    }
}

namespace PerpetuumSoft.Reporting.Export.Pdf
{
    /// <summary>Writes each page with its text controls at their places, in the standard Helvetica font.</summary>
    public class PdfExportFilter : ExportFilter
    {
        public PdfExportFilter() { }
        public PdfExportFilter(IContainer container) : base(container) { }
        /// <summary>
        /// Compress, UserPassword and ChangePermissionsPassword are only stored and Write never
        /// reads them, so the PDF always comes out uncompressed and without a password, unlike the
        /// library's filter, which compresses and protects the file when these are set.
        /// </summary>
        public bool Compress { get; set; }
        public string UserPassword { get; set; }
        public string ChangePermissionsPassword { get; set; }
        public override string GetFilterFileExtension() => "pdf";

        private static string Esc(string s) => string.Concat(s.Select(c => c == '(' || c == ')' || c == '\\' ? "\\" + c : c > 255 ? "?" : c.ToString()));

        protected override void Write(Document d, string fileName)
        {
            var latin1 = Encoding.GetEncoding(28591);
            var objects = new List<string>();
            int pageCount = d.Pages.Count;
            // 1 catalog, 2 pages, 3 font, then per page: page object and content stream
            var kids = Enumerable.Range(0, pageCount).Select(i => (4 + 2 * i) + " 0 R");
            objects.Add("<< /Type /Catalog /Pages 2 0 R >>");
            objects.Add("<< /Type /Pages /Kids [" + string.Join(" ", kids) + "] /Count " + pageCount + " >>");
            objects.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>");
            var inv = CultureInfo.InvariantCulture;
            foreach (var page in d.Pages)
            {
                float w = page.Width * 0.75f, h = page.Height * 0.75f;
                var content = new StringBuilder();
                foreach (var c in page.Controls.Where(c => !string.IsNullOrEmpty(c.ExportText)))
                {
                    float size = (c as DOM.TextBox)?.FontSize ?? 10;
                    content.AppendFormat(inv, "BT /F1 {0:0.##} Tf {1:0.##} {2:0.##} Td ({3}) Tj ET\n", size, c.Left * 0.75f, h - c.Top * 0.75f - size, Esc(c.ExportText));
                }
                int contentId = objects.Count + 2;
                objects.Add(string.Format(inv, "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 {0:0.##} {1:0.##}] /Resources << /Font << /F1 3 0 R >> >> /Contents {2} 0 R >>", w, h, contentId));
                objects.Add("<< /Length " + latin1.GetByteCount(content.ToString()) + " >>\nstream\n" + content + "endstream");
            }
            using (var fs = File.Create(fileName))
            {
                var offsets = new List<long>();
                void put(string s) { var b = latin1.GetBytes(s); fs.Write(b, 0, b.Length); }
                put("%PDF-1.4\n");
                for (int i = 0; i < objects.Count; i++) { offsets.Add(fs.Position); put((i + 1) + " 0 obj\n" + objects[i] + "\nendobj\n"); }
                long xref = fs.Position;
                put("xref\n0 " + (objects.Count + 1) + "\n0000000000 65535 f \n");
                foreach (var o in offsets) put(o.ToString("0000000000") + " 00000 n \n");
                put("trailer\n<< /Size " + (objects.Count + 1) + " /Root 1 0 R >>\nstartxref\n" + xref + "\n%%EOF\n");
            }
        }
    }
    public class PdfExportFilterFactory
    {
        public static PdfExportFilterFactory Factory { get; } = new PdfExportFilterFactory();
        public ExportFilter CreateFilter() => new PdfExportFilter();
    }
}

namespace PerpetuumSoft.Reporting.Export.Excel
{
    /// <summary>Excel 97-2003 workbook (.xls), one sheet per page.</summary>
    public class ExcelExportFilter : ExportFilter
    {
        public ExcelExportFilter() { }
        public ExcelExportFilter(IContainer container) : base(container) { }
        public bool WithoutPageBreaks { get; set; }
        public override string GetFilterFileExtension() => "xls";
        protected override void Write(Document d, string fileName) => WriteWorkbook(new NPOI.HSSF.UserModel.HSSFWorkbook(), d, fileName, WithoutPageBreaks);
    }
    public class ExcelExportFilterFactory
    {
        public static ExcelExportFilterFactory Factory { get; } = new ExcelExportFilterFactory();
        public ExportFilter CreateFilter() => new ExcelExportFilter();
    }
}

namespace PerpetuumSoft.Reporting.Export.OpenXML
{
    /// <summary>Excel workbook (.xlsx); with SheetSplitting one sheet per page, else all on one sheet.</summary>
    public class ExcelExportFilter : ExportFilter
    {
        public ExcelExportFilter() { }
        public ExcelExportFilter(IContainer container) : base(container) { }
        /// <summary>
        /// ExportInLargePage, ExportInOnePage and ExportWithoutPageDelimeters are stored but
        /// ignored, unlike the library, where they change the sheet layout; here only SplitSettings
        /// decides between one sheet for all pages and one sheet per page.
        /// </summary>
        public bool ExportInLargePage { get; set; }
        public bool ExportInOnePage { get; set; }
        public bool ExportWithoutPageDelimeters { get; set; }
        public Tracing.SheetSplittingOptions SplitSettings { get; set; }
        public override string GetFilterFileExtension() => "xlsx";
        protected override void Write(Document d, string fileName) =>
            WriteWorkbook(new NPOI.XSSF.UserModel.XSSFWorkbook(), d, fileName, SplitSettings == Tracing.SheetSplittingOptions.OnePage);
    }
}

namespace PerpetuumSoft.Reporting.Export.ExcelXml
{
    /// <summary>Excel 2003 XML spreadsheet (.xml).</summary>
    public class ExcelXmlExportFilter : ExportFilter
    {
        public ExcelXmlExportFilter() { }
        public ExcelXmlExportFilter(IContainer container) : base(container) { }
        public override string GetFilterFileExtension() => "xml";
        protected override void Write(Document d, string fileName)
        {
            var sb = new StringBuilder("<?xml version=\"1.0\"?>\n<?mso-application progid=\"Excel.Sheet\"?>\n<Workbook xmlns=\"urn:schemas-microsoft-com:office:spreadsheet\" xmlns:ss=\"urn:schemas-microsoft-com:office:spreadsheet\">\n");
            var pages = d.GetTextLines();
            for (int p = 0; p < pages.Count; p++)
            {
                sb.Append("<Worksheet ss:Name=\"Seite ").Append(p + 1).Append("\"><Table>\n");
                foreach (var line in pages[p])
                    sb.Append("<Row>").Append(string.Concat(line.Select(c => "<Cell><Data ss:Type=\"String\">" + WebUtility.HtmlEncode(c) + "</Data></Cell>"))).Append("</Row>\n");
                sb.Append("</Table></Worksheet>\n");
            }
            File.WriteAllText(fileName, sb.Append("</Workbook>\n").ToString(), Encoding.UTF8);
        }
    }
    public class ExcelXmlExportFilterFactory
    {
        public static ExcelXmlExportFilterFactory Factory { get; } = new ExcelXmlExportFilterFactory();
        public ExportFilter CreateFilter() => new ExcelXmlExportFilter();
    }
}

namespace PerpetuumSoft.Reporting.Export.Xps
{
    public class XpsExportFilter : ExportFilter
    {
        public XpsExportFilter() { }
        public XpsExportFilter(IContainer container) : base(container) { }
        public override string GetFilterFileExtension() => "xps";
        /// <summary>
        /// Export with this filter throws NotSupportedException, after the save dialog has been
        /// confirmed when showDialog is set, whereas the library writes an XPS file.
        /// </summary>
        protected override void Write(Document d, string fileName) => throw new NotSupportedException("XPS wird von diesem Stand-in nicht geschrieben.");
    }
}

namespace PerpetuumSoft.Reporting.Export.Graph
{
    /// <summary>All pages drawn one below the other into one image.</summary>
    public class GraphExportFilter : ExportFilter
    {
        private readonly ImageFormat _format;
        private readonly string _extension;
        public GraphExportFilter(ImageFormat format, string extension) { _format = format; _extension = extension; }
        public override string GetFilterFileExtension() => _extension;
        protected override void Write(Document d, string fileName)
        {
            int w = (int)Math.Ceiling(d.Pages.Select(p => p.Width).DefaultIfEmpty(1).Max());
            int h = (int)Math.Ceiling(d.Pages.Sum(p => p.Height));
            using (var bmp = new Bitmap(w, Math.Max(h, 1)))
            using (var g = Graphics.FromImage(bmp))
            {
                g.Clear(Color.White);
                float y = 0;
                for (int i = 0; i < d.Pages.Count; i++)
                {
                    var state = g.Save();
                    g.TranslateTransform(0, y);
                    d.PaintPage(i, g);
                    g.Restore(state);
                    y += d.Pages[i].Height;
                }
                bmp.Save(fileName, _format);
            }
        }
    }
    public class BitmapExportFilterFactory
    {
        public static BitmapExportFilterFactory Factory { get; } = new BitmapExportFilterFactory();
        public ExportFilter CreateFilter() => new GraphExportFilter(ImageFormat.Bmp, "bmp");
    }
    public class JpgExportFilterFactory
    {
        public static JpgExportFilterFactory Factory { get; } = new JpgExportFilterFactory();
        public ExportFilter CreateFilter() => new GraphExportFilter(ImageFormat.Jpeg, "jpg");
    }
    public class PngExportFilterFactory
    {
        public static PngExportFilterFactory Factory { get; } = new PngExportFilterFactory();
        public ExportFilter CreateFilter() => new GraphExportFilter(ImageFormat.Png, "png");
    }
}
