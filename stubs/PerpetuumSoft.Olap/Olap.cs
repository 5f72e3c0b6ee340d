// Stand-in for the PerpetuumSoft OLAP component (DataCube, DataCubeGrid, filters), which no registry serves.
// It holds only the namespaces, types and members that 003_TSOLAPCube calls, and does their work plainly:
// the cube groups the rows of a DataTable/DataView/IEnumerable by the Y (row) and X (column) dimension
// fields, sums the facts (or counts rows when there is no fact), honours the fields' filters, and the grid
// paints the result. Save/Load write the field lists as XML of this stand-in's own; the caller keeps the filters.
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
using System.Xml.Linq;
using PerpetuumSoft.Olap.Data;

namespace PerpetuumSoft.Olap
{
    public interface IFilter
    {
        bool IsActive { get; }
        /// <summary>True when the value (or the record in the site) is filtered out.</summary>
        bool IsFiltered(object value, OlapExpressionSite site);
    }

    public class FilterByValue : IFilter
    {
        public Hashtable ExcludedValues { get; } = new Hashtable();
        public bool IsActive => ExcludedValues.Count > 0;
        public bool IsFiltered(object value, OlapExpressionSite site)
        {
            if (value == null || value is DBNull) return false;
            return ExcludedValues.ContainsKey(value) || ExcludedValues.ContainsKey(Convert.ToString(value, CultureInfo.InvariantCulture));
        }
    }

    /// <summary>Condition in DataView.RowFilter syntax over the source's columns, e.g. "Calls &gt; 2".</summary>
    public class FilterByCondition : IFilter
    {
        private DataTable _table;
        private HashSet<DataRow> _passing;
        public FilterByCondition(string expression) { Expression = expression; }
        public string Expression { get; set; } = "";
        public bool IsActive => !string.IsNullOrEmpty(Expression);
        public bool IsFiltered(object value, OlapExpressionSite site)
        {
            DataRow row = site?.Record as DataRow ?? (site?.Record as DataRowView)?.Row;
            if (row == null || !IsActive) return false;
            if (!ReferenceEquals(_table, row.Table))
            {
                _table = row.Table;
                _passing = new HashSet<DataRow>(_table.Select(Expression));
            }
            return !_passing.Contains(row);
        }
    }

    public class Field
    {
        public Field() { }
        public Field(string expression) { Expression = expression; Caption = expression; }
        public string Expression { get; set; } = "";
        public string Caption { get; set; } = "";
        public int Width { get; set; } = 100;
        public IFilter Filter { get; set; }
        /// <summary>The compiled form of Expression, as ClientOlapEngine.CalculateValue takes it.</summary>
        public object ExpressionObject => this;
        public override string ToString() => string.IsNullOrEmpty(Caption) ? Expression : Caption;
    }

    public class FieldCollection : Collection<Field>
    {
        private readonly DataCube _owner;
        internal FieldCollection(DataCube owner) { _owner = owner; }
        protected override void InsertItem(int index, Field item) { base.InsertItem(index, item); _owner?.OnDataCubeChanged(); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); _owner?.OnDataCubeChanged(); }
        protected override void ClearItems() { base.ClearItems(); _owner?.OnDataCubeChanged(); }
        protected override void SetItem(int index, Field item) { base.SetItem(index, item); _owner?.OnDataCubeChanged(); }
    }

    public class DataCubeSettings
    {
        [Flags]
        public enum UpdateMode { None = 0, Fields = 1 }
    }

    public class CellStyle
    {
        public Color BackColor { get; set; } = Color.White;
        public Color ForeColor { get; set; } = Color.Black;
        public Font Font { get; set; }
    }

    public class CellBorder { }

    public class StyleSheet
    {
        public string Name { get; set; } = "";
        public CellStyle ActiveCellStyle { get; set; }
        public CellStyle EvenRowFactStyle { get; set; }
        public CellBorder FactBorder { get; set; }
        public CellStyle FieldCaptionStyle { get; set; }
        public CellStyle GroupTotalStyle { get; set; }
        public CellStyle MainTotalStyle { get; set; }
        public CellStyle OddRowFactStyle { get; set; }
        public CellStyle TableCaptionStyle { get; set; }
        public CellStyle TotalStyle { get; set; }
        public CellStyle XDimensionStyle { get; set; }
        public CellStyle YDimensionStyle { get; set; }
    }

    /// <summary>Result of DataCube.Calculate: row keys (Y values), column keys (X values) and the fact sums.</summary>
    public class CubeResult
    {
        public List<object[]> Rows { get; } = new List<object[]>();
        public List<object[]> Columns { get; } = new List<object[]>();
        public List<string> Facts { get; } = new List<string>();
        internal readonly Dictionary<string, double[]> Cells = new Dictionary<string, double[]>();
        internal static string Key(object[] r, object[] c) => string.Join("\u0001", r.Concat(new object[] { "\u0002" }).Concat(c).Select(v => Convert.ToString(v, CultureInfo.InvariantCulture)));
        /// <summary>Sum of the fact over the cell; a row or column index of -1 sums over all rows or columns.</summary>
        public double GetValue(int row, int column, int fact = 0)
        {
            double sum = 0;
            for (int r = 0; r < Rows.Count; r++)
            {
                if (row >= 0 && r != row) continue;
                for (int c = 0; c < Columns.Count; c++)
                {
                    if (column >= 0 && c != column) continue;
                    if (Cells.TryGetValue(Key(Rows[r], Columns[c]), out var v)) sum += v[fact];
                }
            }
            return sum;
        }
    }

    [ToolboxItem(true)]
    public class DataCube : Component
    {
        private object _dataSource;
        public DataCube()
        {
            XDimensions = new FieldCollection(this);
            YDimensions = new FieldCollection(this);
            Facts = new FieldCollection(this);
            InactiveFields = new FieldCollection(this);
        }

        public event EventHandler DataCubeChanged;
        internal void OnDataCubeChanged() => DataCubeChanged?.Invoke(this, EventArgs.Empty);

        public FieldCollection XDimensions { get; }
        public FieldCollection YDimensions { get; }
        public FieldCollection Facts { get; }
        public FieldCollection InactiveFields { get; }
        public FieldCollection JointFields { get; set; }
        public string Header { get; set; }
        public string Footer { get; set; }
        public string PageHeader { get; set; }
        public string PageFooter { get; set; }
        public bool ShowSingleFact { get; set; }
        public StyleSheet StyleSheet { get; set; } = new StyleSheet();

        public object DataSource
        {
            get => _dataSource;
            set { _dataSource = value; AddMissingFields(); OnDataCubeChanged(); }
        }

        public IEnumerable<Field> AllFields => YDimensions.Concat(XDimensions).Concat(Facts).Concat(InactiveFields);

        /// <summary>Columns of the source that are in no list yet become inactive fields.</summary>
        private void AddMissingFields()
        {
            DataTable t = _dataSource as DataTable ?? (_dataSource as DataView)?.Table;
            if (t == null) return;
            foreach (DataColumn c in t.Columns)
                if (!AllFields.Any(f => f.Expression == c.ColumnName)) InactiveFields.Add(new Field(c.ColumnName));
        }

        /// <summary>The layout as the XML that Save writes; setting it loads it.</summary>
        public string Layout
        {
            get { using (var ms = new MemoryStream()) { Save(ms, DataCubeSettings.UpdateMode.Fields); return System.Text.Encoding.UTF8.GetString(ms.ToArray()); } }
            set { if (string.IsNullOrEmpty(value)) return; using (var ms = new MemoryStream(System.Text.Encoding.UTF8.GetBytes(value))) Load(ms); }
        }

        public void Save(Stream stream, DataCubeSettings.UpdateMode mode)
        {
            var root = new XElement("DataCube");
            void add(string area, FieldCollection list)
            {
                foreach (var f in list)
                    root.Add(new XElement("Field", new XAttribute("Area", area), new XAttribute("Expression", f.Expression ?? ""),
                        new XAttribute("Caption", f.Caption ?? ""), new XAttribute("Width", f.Width)));
            }
            if ((mode & DataCubeSettings.UpdateMode.Fields) != 0)
            {
                add("Y", YDimensions); add("X", XDimensions); add("Fact", Facts); add("Inactive", InactiveFields);
            }
            var bytes = System.Text.Encoding.UTF8.GetBytes(root.ToString());
            stream.Write(bytes, 0, bytes.Length);
        }

        public void Load(Stream stream)
        {
            var root = XElement.Load(stream);
            foreach (var e in root.Elements("Field"))
            {
                string expr = (string)e.Attribute("Expression") ?? "";
                foreach (var l in new[] { XDimensions, YDimensions, Facts, InactiveFields })
                    foreach (var old in l.Where(x => x.Expression == expr).ToList()) l.Remove(old);
                var f = new Field(expr) { Caption = (string)e.Attribute("Caption") ?? expr, Width = (int?)e.Attribute("Width") ?? 100 };
                switch ((string)e.Attribute("Area"))
                {
                    case "X": XDimensions.Add(f); break;
                    case "Y": YDimensions.Add(f); break;
                    case "Fact": Facts.Add(f); break;
                    default: InactiveFields.Add(f); break;
                }
            }
            AddMissingFields();
            OnDataCubeChanged();
        }

        /// <summary>Groups the filtered rows by the Y and X fields and sums each fact (counts rows without facts).</summary>
        public CubeResult Calculate()
        {
            var result = new CubeResult();
            var facts = Facts.ToList();
            result.Facts.AddRange(facts.Count > 0 ? facts.Select(f => f.ToString()) : new[] { "Anzahl" });
            object src = JointFields != null ? new SourceWrapper(_dataSource, JointFields) : _dataSource;
            var rows = ClientOlapEngine.GetEnumerable(src);
            if (rows == null) return result;
            var filtered = AllFields.Where(f => f.Filter != null && f.Filter.IsActive).ToList();
            var rowKeys = new Dictionary<string, object[]>();
            var colKeys = new Dictionary<string, object[]>();
            var site = new OlapExpressionSite();
            foreach (var rec in rows)
            {
                site.Record = rec;
                bool skip = false;
                foreach (var f in filtered)
                {
                    site.Value = ClientOlapEngine.CalculateValue(f, site);
                    if (f.Filter.IsFiltered(site.Value, site)) { skip = true; break; }
                }
                if (skip) continue;
                var r = YDimensions.Select(f => ClientOlapEngine.CalculateValue(f, site)).ToArray();
                var c = XDimensions.Select(f => ClientOlapEngine.CalculateValue(f, site)).ToArray();
                rowKeys[CubeResult.Key(r, new object[0])] = r;
                colKeys[CubeResult.Key(new object[0], c)] = c;
                string key = CubeResult.Key(r, c);
                if (!result.Cells.TryGetValue(key, out var sums)) result.Cells[key] = sums = new double[result.Facts.Count];
                if (facts.Count == 0) sums[0] += 1;
                for (int i = 0; i < facts.Count; i++)
                {
                    var v = ClientOlapEngine.CalculateValue(facts[i], site);
                    if (v == null || v is DBNull) continue;
                    sums[i] += double.TryParse(Convert.ToString(v, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, out var d) ? d : 1;
                }
            }
            result.Rows.AddRange(rowKeys.Values.OrderBy(k => k, KeyComparer.Instance));
            result.Columns.AddRange(colKeys.Values.OrderBy(k => k, KeyComparer.Instance));
            return result;
        }

        private class KeyComparer : IComparer<object[]>
        {
            public static readonly KeyComparer Instance = new KeyComparer();
            public int Compare(object[] a, object[] b)
            {
                for (int i = 0; i < Math.Min(a.Length, b.Length); i++)
                {
                    int c;
                    try { c = Comparer.Default.Compare(a[i] is DBNull ? null : a[i], b[i] is DBNull ? null : b[i]); }
                    catch (ArgumentException) { c = string.CompareOrdinal(Convert.ToString(a[i]), Convert.ToString(b[i])); }
                    if (c != 0) return c;
                }
                return a.Length.CompareTo(b.Length);
            }
        }
    }
}

namespace PerpetuumSoft.Olap.Data
{
    public class OlapExpressionSite
    {
        public object Record { get; set; }
        public object Value { get; set; }
    }

    /// <summary>Reads a source through its joint fields; this stand-in passes the rows through.</summary>
    public class SourceWrapper : IEnumerable
    {
        private readonly object _source;
        public SourceWrapper(object source, FieldCollection jointFields) { _source = source; }
        public IEnumerator GetEnumerator() => (ClientOlapEngine.GetEnumerable(_source) ?? new object[0]).GetEnumerator();
    }

    public static class ClientOlapEngine
    {
        public static IEnumerable GetEnumerable(object source)
        {
            switch (source)
            {
                case null: return null;
                case DataTable t: return t.DefaultView;
                case DataSet ds: return ds.Tables.Count > 0 ? ds.Tables[0].DefaultView : null;
                case IListSource ls: return ls.GetList();
                case string _: return null;
                case IEnumerable e: return e;
                default: return null;
            }
        }

        /// <summary>The value of the field (a column or property named by its Expression) in the site's record.</summary>
        public static object CalculateValue(object expressionObject, OlapExpressionSite site)
        {
            string name = (expressionObject as Field)?.Expression ?? Convert.ToString(expressionObject);
            object rec = site?.Record;
            switch (rec)
            {
                case null: return null;
                case DataRowView v: return v.Row.Table.Columns.Contains(name) ? v[name] : null;
                case DataRow r: return r.Table.Columns.Contains(name) ? r[name] : null;
                case IDictionary d: return d.Contains(name) ? d[name] : null;
                default: return TypeDescriptor.GetProperties(rec).Find(name, true)?.GetValue(rec);
            }
        }
    }
}
