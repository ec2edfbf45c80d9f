// Stand-in for the ASP.NET Chart control library (assembly System.Web.DataVisualization, namespace
// System.Web.UI.DataVisualization.Charting) that the TalveNor site uses. Written from the site's
// code only (ICDAS_3_0/Data_Log_Analysis/*, ICDAS_3_0/App_Reports/AlarmLogTrendPdfReport.aspx.cs):
// a Chart with series, one chart area with X/Y/Y2 axes, legends and titles, bound from a
// DataSource (XValueMember/YValueMembers) or Points.DataBindXY, drawn with System.Drawing into a
// PNG by SaveImage, and rendered on a page as an <img> of such a PNG under ~/ChartImages/.
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Web.UI.WebControls;

namespace System.Web.UI.DataVisualization.Charting
{
    /// <summary>
    /// Only three chart types exist here; the real enumeration has many more, such as Area, Bar,
    /// Pie and Spline.
    /// </summary>
    public enum SeriesChartType { Point, Line, Column }
    public enum ChartValueType { Auto, Int32, DateTime }
    public enum AxisType { Primary, Secondary }
    public enum AxisEnabled { Auto, True, False }
    public enum Docking { Top, Bottom }
    public enum ChartImageFormat { Png }

    /// <summary>A rectangle in percent of the chart (legends) or of the chart area (InnerPlotPosition).</summary>
    public class ElementPosition
    {
        internal bool Auto = true;
        internal ElementPosition() { }
        public ElementPosition(float x, float y, float width, float height)
        {
            X = x; Y = y; Width = width; Height = height; Auto = false;
        }
        public float X { get; set; }
        public float Y { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }
    }

    public abstract class ChartNamedElement
    {
        public string Name { get; set; }
    }

    public class ChartNamedElementCollection<T> : Collection<T> where T : ChartNamedElement
    {
        public T this[string name]
        {
            get
            {
                T found = this.FirstOrDefault(e => e.Name == name);
                if (found == null) throw new ArgumentException("No chart element named '" + name + "'.", nameof(name));
                return found;
            }
        }

        protected override void InsertItem(int index, T item)
        {
            if (item == null) throw new ArgumentNullException(nameof(item));
            if (!string.IsNullOrEmpty(item.Name) && this.Any(e => e.Name == item.Name))
                throw new ArgumentException("A chart element named '" + item.Name + "' already exists in the collection.");
            base.InsertItem(index, item);
        }
    }

    public class Title : ChartNamedElement
    {
        public string Text { get; set; } = "";
        public Docking Docking { get; set; } = Docking.Top;
    }

    public class TitleCollection : ChartNamedElementCollection<Title>
    {
        /// <summary>Adds a title with this name (not text); set Text afterwards.</summary>
        public Title Add(string name) { var t = new Title { Name = name }; Add(t); return t; }
    }

    public class Legend : ChartNamedElement
    {
        /// <summary>
        /// Only a constructor taking a name exists here; the real Legend also has a parameterless
        /// one.
        /// </summary>
        public Legend(string name) { Name = name; }
        public ElementPosition Position { get; set; } = new ElementPosition();
    }

    public class LegendCollection : ChartNamedElementCollection<Legend> { }

    public class LabelStyle
    {
        public string Format { get; set; } = "";
        public Font Font { get; set; } = new Font(FontFamily.GenericSansSerif, 8f);
        public int Angle { get; set; }
        public bool Enabled { get; set; } = true;
    }

    public class Grid
    {
        public bool Enabled { get; set; } = true;
        public int LineWidth { get; set; } = 1;
    }

    public class Axis
    {
        public AxisEnabled Enabled { get; set; } = AxisEnabled.Auto;
        public double Minimum { get; set; } = double.NaN;
        public double Maximum { get; set; } = double.NaN;
        public double Interval { get; set; }
        public string Title { get; set; } = "";
        public Font TitleFont { get; set; } = new Font(FontFamily.GenericSansSerif, 8f);
        public LabelStyle LabelStyle { get; set; } = new LabelStyle();
        public Grid MajorGrid { get; set; } = new Grid();
        public bool IsMarginVisible { get; set; } = true;
    }

    public class ChartArea : ChartNamedElement
    {
        public ChartArea(string name) { Name = name; AxisY2.MajorGrid.Enabled = false; }
        public Axis AxisX { get; } = new Axis();
        public Axis AxisY { get; } = new Axis();
        public Axis AxisY2 { get; } = new Axis();
        public ElementPosition InnerPlotPosition { get; set; } = new ElementPosition();
    }

    public class ChartAreaCollection : ChartNamedElementCollection<ChartArea> { }

    public class DataPoint
    {
        /// <summary>
        /// The X value and the single Y value are internal here; the real DataPoint exposes a
        /// public XValue and a YValues array.
        /// </summary>
        internal double XValue;
        internal double YValue = double.NaN;   // NaN: an empty point (a gap)
        internal string AxisLabel;             // set when the X value was text
        public Color Color { get; set; } = Color.Empty;
    }

    public class DataPointCollection : Collection<DataPoint>
    {
        internal bool XIsDate;

        /// <summary>One point per X value, Y from the first Y list; text X values are plotted 1, 2, 3... and label the axis.</summary>
        public void DataBindXY(IEnumerable xValue, params IEnumerable[] yValues)
        {
            Clear();
            XIsDate = false;
            List<object> xs = xValue?.Cast<object>().ToList() ?? new List<object>();
            // Only the first Y list is used and any further lists are ignored, whereas the real
            // DataBindXY gives each point one Y value per list.
            List<object> ys = yValues != null && yValues.Length > 0 && yValues[0] != null ? yValues[0].Cast<object>().ToList() : new List<object>();
            for (int i = 0; i < Math.Max(xs.Count, ys.Count); i++)
                AddBound(i < xs.Count ? xs[i] : null, i < ys.Count ? ys[i] : null, ChartValueType.Auto);
        }

        internal void AddBound(object x, object y, ChartValueType xType)
        {
            var p = new DataPoint();
            if (x is DateTime dt) { p.XValue = dt.ToOADate(); XIsDate = true; }
            else if (x == null || x is DBNull) p.XValue = Count + 1;
            else if (x is string s)
            {
                if (xType == ChartValueType.DateTime && DateTime.TryParse(s, out DateTime d)) { p.XValue = d.ToOADate(); XIsDate = true; }
                else { p.XValue = Count + 1; p.AxisLabel = s; }
            }
            else p.XValue = Convert.ToDouble(x, CultureInfo.InvariantCulture);
            if (y != null && !(y is DBNull))
                p.YValue = y is string ys ? double.Parse(ys, CultureInfo.CurrentCulture) : Convert.ToDouble(y, CultureInfo.InvariantCulture);
            Add(p);
        }
    }

    public class Series : ChartNamedElement
    {
        /// <summary>
        /// The constructor is internal, so a series can only come from
        /// SeriesCollection.Add(string); the real Series has public constructors.
        /// </summary>
        internal Series(string name) { Name = name; }
        public SeriesChartType ChartType { get; set; } = SeriesChartType.Column;
        public Color Color { get; set; } = Color.Empty;
        public int BorderWidth { get; set; } = 1;
        public AxisType XAxisType { get; set; } = AxisType.Primary;
        public AxisType YAxisType { get; set; } = AxisType.Primary;
        public ChartValueType XValueType { get; set; } = ChartValueType.Auto;
        public ChartValueType YValueType { get; set; } = ChartValueType.Auto;
        public string XValueMember { get; set; } = "";
        public string YValueMembers { get; set; } = "";
        public string Legend { get; set; } = "Default";
        public bool IsVisibleInLegend { get; set; } = true;
        public bool IsValueShownAsLabel { get; set; }
        public DataPointCollection Points { get; } = new DataPointCollection();
    }

    public class SeriesCollection : ChartNamedElementCollection<Series>
    {
        public Series Add(string name) { var s = new Series(name); Add(s); return s; }
    }

    /// <summary>The chart control. Width/Height (pixels) size the image; 300 x 300 when not set.</summary>
    public class Chart : WebControl
    {
        private bool _bound;

        public Chart() : base(HtmlTextWriterTag.Img) { }

        public SeriesCollection Series { get; } = new SeriesCollection();
        public ChartAreaCollection ChartAreas { get; } = new ChartAreaCollection();
        public LegendCollection Legends { get; } = new LegendCollection();
        public TitleCollection Titles { get; } = new TitleCollection();
        public object DataSource { get; set; }

        /// <summary>Fills the points of every series that names a YValueMembers field from DataSource.</summary>
        public override void DataBind()
        {
            base.DataBind();
            _bound = true;
            if (DataSource == null) return;
            object src = DataSource is DataSet ds ? (ds.Tables.Count > 0 ? ds.Tables[0] : null) : DataSource;
            if (src is IListSource ls) src = ls.GetList();
            if (!(src is IEnumerable rows)) return;
            foreach (Series s in Series)
            {
                if (string.IsNullOrEmpty(s.YValueMembers)) continue;
                // Only the first name in YValueMembers is bound and the rest are dropped, whereas
                // the real control binds each comma-separated member as one Y value of the point.
                string yField = s.YValueMembers.Split(',')[0].Trim();
                s.Points.Clear();
                s.Points.XIsDate = s.XValueType == ChartValueType.DateTime;
                foreach (object row in rows)
                    s.Points.AddBound(string.IsNullOrEmpty(s.XValueMember) ? null : Field(row, s.XValueMember.Trim()), Field(row, yField), s.XValueType);
            }
        }

        private static object Field(object row, string name)
        {
            if (row is DataRowView drv) return drv[name];
            if (row is DataRow dr) return dr[name];
            if (row is IDataRecord rec) return rec[name];
            return DataBinder.GetPropertyValue(row, name);
        }

        private static int Pixels(Unit u) { return u.IsEmpty || u.Value <= 0 ? 300 : (int)u.Value; }

        private Bitmap Draw()
        {
            if (DataSource != null && !_bound) DataBind();
            var bmp = new Bitmap(Pixels(Width), Pixels(Height));
            using (Graphics g = Graphics.FromImage(bmp)) new ChartPainter(this, g, bmp.Width, bmp.Height).Paint();
            return bmp;
        }

        public void SaveImage(string imageFileName)
        {
            using (Bitmap b = Draw()) b.Save(imageFileName, ImageFormat.Png);
        }

        public void SaveImage(Stream imageStream, ChartImageFormat format)
        {
            // The format argument is not read and the image is always PNG, the only member
            // ChartImageFormat has here; the real control writes other formats too.
            using (Bitmap b = Draw()) b.Save(imageStream, ImageFormat.Png);
        }

        /// <summary>Writes the chart as a PNG under ~/ChartImages/ (files older than ten minutes are removed) and renders an img of it.</summary>
        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            // Every render writes a new file under ~/ChartImages/, and files there older than ten
            // minutes are deleted; ImageLocation, ImageStorageMode and the image handler of the
            // real control do not exist here.
            string dir = Page.MapPath("~/ChartImages/");
            Directory.CreateDirectory(dir);
            foreach (FileInfo old in new DirectoryInfo(dir).GetFiles("chart_*.png"))
                if (old.LastWriteTimeUtc < DateTime.UtcNow.AddMinutes(-10)) try { old.Delete(); } catch (IOException) { }
            string name = "chart_" + Guid.NewGuid().ToString("N") + ".png";
            SaveImage(Path.Combine(dir, name));
            writer.AddAttribute(HtmlTextWriterAttribute.Src, ResolveUrl("~/ChartImages/" + name));
            writer.AddAttribute(HtmlTextWriterAttribute.Width, Pixels(Width).ToString(CultureInfo.InvariantCulture));
            writer.AddAttribute(HtmlTextWriterAttribute.Height, Pixels(Height).ToString(CultureInfo.InvariantCulture));
            writer.AddAttribute(HtmlTextWriterAttribute.Alt, Titles.Count > 0 ? Titles[0].Text : "Chart");
            base.AddAttributesToRender(writer);
        }
    }

    /// <summary>Draws a Chart: titles, the first chart area (grid, axes, series) and the legends.</summary>
    internal sealed class ChartPainter
    {
        /// <summary>
        /// A series without a Color of its own takes one of these by its index in the Series
        /// collection, wrapping after ten; these are not the real control's default palette colors.
        /// </summary>
        private static readonly Color[] Palette =
        {
            Color.FromArgb(31, 119, 180), Color.FromArgb(255, 127, 14), Color.FromArgb(44, 160, 44), Color.FromArgb(214, 39, 40),
            Color.FromArgb(148, 103, 189), Color.FromArgb(140, 86, 75), Color.FromArgb(227, 119, 194), Color.FromArgb(127, 127, 127),
            Color.FromArgb(188, 189, 34), Color.FromArgb(23, 190, 207)
        };

        private readonly Chart _c;
        private readonly Graphics _g;
        private readonly int _w, _h;
        private readonly Font _font = new Font(FontFamily.GenericSansSerif, 8f);
        private readonly Font _titleFont = new Font(FontFamily.GenericSansSerif, 9f, FontStyle.Bold);

        private sealed class Scale
        {
            public double Min, Max, Interval;
            public bool Date, Indexed;
            public float From, To;   // pixels of Min and Max
            public float Map(double v) => (float)(From + (v - Min) / (Max - Min) * (To - From));
        }

        public ChartPainter(Chart chart, Graphics g, int w, int h) { _c = chart; _g = g; _w = w; _h = h; }

        private Color ColorOf(Series s) => s.Color.IsEmpty ? Palette[_c.Series.IndexOf(s) % Palette.Length] : s.Color;

        public void Paint()
        {
            _g.Clear(Color.White);
            _g.SmoothingMode = SmoothingMode.AntiAlias;
            _g.TextRenderingHint = TextRenderingHint.AntiAlias;

            // Titles docked at the top and bottom take their rows off the chart area.
            float top = 4, bottom = _h - 4;
            foreach (Title t in _c.Titles.Where(t => !string.IsNullOrEmpty(t.Text)))
            {
                SizeF sz = _g.MeasureString(t.Text, _titleFont, _w);
                float y = t.Docking == Docking.Top ? top : bottom - sz.Height;
                _g.DrawString(t.Text, _titleFont, Brushes.Black, new RectangleF(0, y, _w, sz.Height), new StringFormat { Alignment = StringAlignment.Center });
                if (t.Docking == Docking.Top) top += sz.Height + 2; else bottom -= sz.Height + 2;
            }

            // Legends without a position of their own stand in a column on the right.
            var autoEntries = _c.Legends.Where(l => l.Position.Auto).SelectMany(Entries).ToList();
            float legendW = autoEntries.Count == 0 ? 0 : autoEntries.Max(s => _g.MeasureString(s.Name, _font).Width) + 34;
            var area = new RectangleF(0, top, _w - legendW, bottom - top);
            // Only the first chart area is drawn, and every series goes into it because Series has
            // no ChartArea property here; the real control draws every area with the series
            // assigned to it.
            if (_c.ChartAreas.Count > 0) PaintArea(_c.ChartAreas[0], area);

            float ly = top + 10;
            foreach (Series s in autoEntries)
            {
                PaintLegendEntry(s, new RectangleF(area.Right + 4, ly, legendW - 8, 16), _font);
                ly += 16;
            }
            foreach (Legend l in _c.Legends.Where(l => !l.Position.Auto)) PaintPositionedLegend(l);
        }

        private IEnumerable<Series> Entries(Legend l) => _c.Series.Where(s => s.IsVisibleInLegend && s.Legend == l.Name);

        private void PaintPositionedLegend(Legend l)
        {
            var entries = Entries(l).ToList();
            if (entries.Count == 0) return;
            var r = new RectangleF(l.Position.X * _w / 100f, l.Position.Y * _h / 100f, l.Position.Width * _w / 100f, l.Position.Height * _h / 100f);
            float each = r.Width / entries.Count;
            for (int i = 0; i < entries.Count; i++)
            {
                var cell = new RectangleF(r.X + i * each, r.Y, each, r.Height);
                // Shrink the text until it fits the cell, as the real legend does.
                float size = Math.Min(8f, Math.Max(5f, cell.Height * 0.75f * 72f / _g.DpiY));
                Font f = new Font(FontFamily.GenericSansSerif, size);
                while (size > 5f && _g.MeasureString(entries[i].Name, f).Width > cell.Width - 26)
                {
                    f.Dispose(); size -= 0.5f; f = new Font(FontFamily.GenericSansSerif, size);
                }
                PaintLegendEntry(entries[i], cell, f);
                f.Dispose();
            }
        }

        private void PaintLegendEntry(Series s, RectangleF cell, Font f)
        {
            float cy = cell.Y + cell.Height / 2;
            using (var br = new SolidBrush(ColorOf(s)))
            using (var pen = new Pen(ColorOf(s), Math.Max(2, s.BorderWidth)))
            {
                if (s.ChartType == SeriesChartType.Line) _g.DrawLine(pen, cell.X + 2, cy, cell.X + 20, cy);
                else _g.FillRectangle(br, cell.X + 6, cy - 4, 9, 8);
            }
            _g.DrawString(s.Name, f, Brushes.Black, new RectangleF(cell.X + 24, cell.Y, Math.Max(1, cell.Width - 24), cell.Height),
                new StringFormat { LineAlignment = StringAlignment.Center, FormatFlags = StringFormatFlags.NoWrap, Trimming = StringTrimming.None });
        }

        private void PaintArea(ChartArea a, RectangleF area)
        {
            var series = _c.Series.ToList();
            bool indexed = series.Any(s => s.Points.Any(p => p.AxisLabel != null));
            bool date = !indexed && series.Any(s => s.Points.XIsDate || (s.XValueType == ChartValueType.DateTime && s.Points.Count > 0));
            var primary = series.Where(s => s.YAxisType == AxisType.Primary).ToList();
            var secondary = series.Where(s => s.YAxisType == AxisType.Secondary).ToList();
            bool showX = a.AxisX.Enabled != AxisEnabled.False;
            bool showY = a.AxisY.Enabled == AxisEnabled.True || (a.AxisY.Enabled == AxisEnabled.Auto && (primary.Count > 0 || secondary.Count == 0));
            bool showY2 = a.AxisY2.Enabled == AxisEnabled.True || (a.AxisY2.Enabled == AxisEnabled.Auto && secondary.Count > 0);

            // X range from the points; columns and text categories get half a slot (or one index) of margin.
            double spacing = indexed ? 1 : MinSpacing(series);
            var labels = new Dictionary<int, string>();
            foreach (Series s in series) foreach (DataPoint p in s.Points)
                if (p.AxisLabel != null && !labels.ContainsKey((int)Math.Round(p.XValue))) labels[(int)Math.Round(p.XValue)] = p.AxisLabel;
            // X interval: as many ticks as the labels leave room for (measured on a first, rough scale).
            double xMargin = a.AxisX.IsMarginVisible && (indexed || series.Any(s => s.ChartType == SeriesChartType.Column && s.Points.Count > 0)) ? (indexed ? 1 : spacing / 2) : 0;
            var xValues = series.SelectMany(s => s.Points).Select(p => p.XValue).ToList();
            var x = MakeScale(a.AxisX, xValues, false, xMargin, date, indexed, Math.Max(2, (int)(area.Width / 100)));
            SizeF biggest = Ticks(x).Select(v => Label(a.AxisX, x, v, labels)).Where(t => t != null)
                .Select(t => _g.MeasureString(t, a.AxisX.LabelStyle.Font)).OrderByDescending(sz => sz.Width).FirstOrDefault();
            double angle = Math.Abs(a.AxisX.LabelStyle.Angle) * Math.PI / 180;
            double room = angle == 0 ? biggest.Width + 15 : Math.Min(biggest.Width + 15, biggest.Height / Math.Sin(angle) + 4);
            x = MakeScale(a.AxisX, xValues, false, xMargin, date, indexed, Math.Max(2, (int)(area.Width * 0.85 / Math.Max(20, room))));
            int yTicks = Math.Max(2, (int)(area.Height / 40));
            var y = MakeScale(a.AxisY, primary.SelectMany(s => s.Points).Select(p => p.YValue), true, 0, false, false, yTicks);
            var y2 = secondary.Any(s => s.Points.Any(p => !double.IsNaN(p.YValue))) || !double.IsNaN(a.AxisY2.Minimum) || !double.IsNaN(a.AxisY2.Maximum)
                ? MakeScale(a.AxisY2, secondary.SelectMany(s => s.Points).Select(p => p.YValue), true, 0, false, false, yTicks, y)
                : new Scale { Min = y.Min, Max = y.Max, Interval = y.Interval };

            var xTicks = Ticks(x).Select(v => new KeyValuePair<double, string>(v, Label(a.AxisX, x, v, labels))).Where(t => t.Value != null).ToList();
            var yTicksL = Ticks(y).Select(v => new KeyValuePair<double, string>(v, Label(a.AxisY, y, v, null))).ToList();
            var y2TicksL = Ticks(y2).Select(v => new KeyValuePair<double, string>(v, Label(a.AxisY2, y2, v, null))).ToList();

            // Plot rectangle: InnerPlotPosition (percent of the area) or room left for labels and titles.
            RectangleF plot;
            if (!a.InnerPlotPosition.Auto)
                plot = new RectangleF(area.X + a.InnerPlotPosition.X * area.Width / 100f, area.Y + a.InnerPlotPosition.Y * area.Height / 100f,
                    a.InnerPlotPosition.Width * area.Width / 100f, a.InnerPlotPosition.Height * area.Height / 100f);
            else
            {
                float l = area.X + 6 + (showY ? LabelsWidth(a.AxisY, yTicksL) + TitleRoom(a.AxisY) + 6 : 0);
                float r = area.Right - 12 - (showY2 ? LabelsWidth(a.AxisY2, y2TicksL) + TitleRoom(a.AxisY2) + 6 : 0);
                float b = area.Bottom - 4 - (showX ? XLabelsHeight(a.AxisX, xTicks) + TitleRoom(a.AxisX) + 6 : 0);
                plot = new RectangleF(l, area.Y + 10, Math.Max(10, r - l), Math.Max(10, b - area.Y - 10));
            }
            x.From = plot.Left; x.To = plot.Right;
            y.From = y2.From = plot.Bottom; y.To = y2.To = plot.Top;

            // Grid lines, then the series clipped to the plot, then axes, ticks, labels and titles.
            using (var gridPen = new Pen(Color.Silver))
            {
                if (a.AxisX.MajorGrid.Enabled && a.AxisX.MajorGrid.LineWidth > 0)
                    foreach (var t in xTicks) { gridPen.Width = a.AxisX.MajorGrid.LineWidth; _g.DrawLine(gridPen, x.Map(t.Key), plot.Top, x.Map(t.Key), plot.Bottom); }
                if (a.AxisY.MajorGrid.Enabled && a.AxisY.MajorGrid.LineWidth > 0)
                    foreach (var t in yTicksL) { gridPen.Width = a.AxisY.MajorGrid.LineWidth; _g.DrawLine(gridPen, plot.Left, y.Map(t.Key), plot.Right, y.Map(t.Key)); }
                if (showY2 && a.AxisY2.MajorGrid.Enabled && a.AxisY2.MajorGrid.LineWidth > 0)
                    foreach (var t in y2TicksL) { gridPen.Width = a.AxisY2.MajorGrid.LineWidth; _g.DrawLine(gridPen, plot.Left, y2.Map(t.Key), plot.Right, y2.Map(t.Key)); }
            }

            GraphicsState state = _g.Save();
            _g.SetClip(RectangleF.Inflate(plot, 1, 1));
            var columns = series.Where(s => s.ChartType == SeriesChartType.Column && s.Points.Count > 0).ToList();
            var valueLabels = new List<Action>();   // drawn after the clip is lifted, so they may stand above the plot
            foreach (Series s in series) PaintSeries(s, x, s.YAxisType == AxisType.Secondary ? y2 : y, spacing, columns, valueLabels);
            _g.Restore(state);
            valueLabels.ForEach(draw => draw());

            if (showX)
            {
                _g.DrawLine(Pens.Black, plot.Left, plot.Bottom, plot.Right, plot.Bottom);
                float labelBottom = plot.Bottom + 5;
                foreach (var t in xTicks)
                {
                    float px = x.Map(t.Key);
                    _g.DrawLine(Pens.Black, px, plot.Bottom, px, plot.Bottom + 4);
                    if (a.AxisX.LabelStyle.Enabled) labelBottom = Math.Max(labelBottom, DrawXLabel(t.Value, a.AxisX.LabelStyle, px, plot.Bottom + 6));
                }
                if (!string.IsNullOrEmpty(a.AxisX.Title))
                    _g.DrawString(a.AxisX.Title, a.AxisX.TitleFont, Brushes.Black, (plot.Left + plot.Right) / 2, labelBottom + 2, new StringFormat { Alignment = StringAlignment.Center });
            }
            if (showY) PaintYAxis(a.AxisY, y, yTicksL, plot.Left, -1, plot);
            if (showY2) PaintYAxis(a.AxisY2, y2, y2TicksL, plot.Right, 1, plot);
        }

        private void PaintSeries(Series s, Scale x, Scale y, double spacing, List<Series> columns, List<Action> valueLabels)
        {
            Color color = ColorOf(s);
            var pts = s.Points;
            if (s.ChartType == SeriesChartType.Line)
                using (var pen = new Pen(color, Math.Max(1, s.BorderWidth)) { LineJoin = LineJoin.Round })
                {
                    var run = new List<PointF>();
                    foreach (DataPoint p in pts.Concat(new[] { new DataPoint() }))   // the NaN sentinel ends the last run
                    {
                        if (!double.IsNaN(p.YValue)) { run.Add(new PointF(x.Map(p.XValue), y.Map(p.YValue))); continue; }
                        if (run.Count > 1) _g.DrawLines(pen, run.ToArray());
                        else if (run.Count == 1) _g.FillEllipse(pen.Brush, run[0].X - 1.5f, run[0].Y - 1.5f, 3, 3);
                        run.Clear();
                    }
                }
            foreach (DataPoint p in pts)
            {
                if (double.IsNaN(p.YValue)) continue;
                float px = x.Map(p.XValue), py = y.Map(p.YValue);
                using (var br = new SolidBrush(p.Color.IsEmpty ? color : p.Color))
                {
                    if (s.ChartType == SeriesChartType.Column)
                    {
                        // Columns of several series stand side by side within 80% of a slot.
                        float slot = Math.Abs(x.Map(x.Min + spacing) - x.Map(x.Min)) * 0.8f;
                        float w = Math.Max(1, slot / columns.Count);
                        float left = px - slot / 2 + columns.IndexOf(s) * w;
                        float zero = y.Map(Math.Max(y.Min, Math.Min(y.Max, 0)));
                        _g.FillRectangle(br, left, Math.Min(py, zero), w, Math.Max(1, Math.Abs(zero - py)));
                        px = left + w / 2;
                    }
                    else if (s.ChartType == SeriesChartType.Point)
                    {
                        float r = Math.Max(3, s.BorderWidth + 2);
                        _g.FillEllipse(br, px - r, py - r, 2 * r, 2 * r);
                    }
                }
                if (s.IsValueShownAsLabel && px >= x.From - 1 && px <= x.To + 1)
                {
                    string text = s.YValueType == ChartValueType.Int32 ? Math.Round(p.YValue).ToString(CultureInfo.CurrentCulture) : p.YValue.ToString("G", CultureInfo.CurrentCulture);
                    SizeF sz = _g.MeasureString(text, _font);
                    float lx = px - sz.Width / 2, ly = Math.Max(y.To - sz.Height, Math.Min(y.From, py) - sz.Height - 2);
                    valueLabels.Add(() => _g.DrawString(text, _font, Brushes.Black, lx, ly));
                }
            }
        }

        private void PaintYAxis(Axis axis, Scale s, List<KeyValuePair<double, string>> ticks, float at, int side, RectangleF plot)
        {
            _g.DrawLine(Pens.Black, at, plot.Top, at, plot.Bottom);
            float widest = 0;
            var fmt = new StringFormat { Alignment = side < 0 ? StringAlignment.Far : StringAlignment.Near, LineAlignment = StringAlignment.Center };
            foreach (var t in ticks)
            {
                float py = s.Map(t.Key);
                _g.DrawLine(Pens.Black, at, py, at + 4 * side, py);
                if (!axis.LabelStyle.Enabled) continue;
                _g.DrawString(t.Value, axis.LabelStyle.Font, Brushes.Black, at + 6 * side, py, fmt);
                widest = Math.Max(widest, _g.MeasureString(t.Value, axis.LabelStyle.Font).Width);
            }
            if (string.IsNullOrEmpty(axis.Title)) return;
            GraphicsState st = _g.Save();
            _g.TranslateTransform(at + side * (widest + 10 + axis.TitleFont.GetHeight(_g) / 2), (plot.Top + plot.Bottom) / 2);
            _g.RotateTransform(side < 0 ? -90 : 90);
            _g.DrawString(axis.Title, axis.TitleFont, Brushes.Black, 0, 0, new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center });
            _g.Restore(st);
        }

        // Draws an X label at the tick: centred when level, otherwise turned by Angle with its end
        // (negative angles) or start (positive) at the tick. Returns the lowest pixel it reaches.
        private float DrawXLabel(string text, LabelStyle ls, float px, float py)
        {
            SizeF sz = _g.MeasureString(text, ls.Font);
            if (ls.Angle == 0)
            {
                _g.DrawString(text, ls.Font, Brushes.Black, Math.Max(0, Math.Min(_w - sz.Width, px - sz.Width / 2)), py);
                return py + sz.Height;
            }
            GraphicsState st = _g.Save();
            _g.TranslateTransform(px, py + sz.Height / 2 * (float)Math.Abs(Math.Cos(ls.Angle * Math.PI / 180)));
            _g.RotateTransform(ls.Angle);
            _g.DrawString(text, ls.Font, Brushes.Black, 0, 0, new StringFormat { Alignment = ls.Angle < 0 ? StringAlignment.Far : StringAlignment.Near, LineAlignment = StringAlignment.Center });
            _g.Restore(st);
            return py + RotatedHeight(sz, ls.Angle);
        }

        private static float RotatedHeight(SizeF sz, int angle)
        {
            double r = angle * Math.PI / 180;
            return (float)(sz.Width * Math.Abs(Math.Sin(r)) + sz.Height * Math.Abs(Math.Cos(r)));
        }

        private float LabelsWidth(Axis axis, List<KeyValuePair<double, string>> ticks) =>
            !axis.LabelStyle.Enabled || ticks.Count == 0 ? 0 : ticks.Max(t => _g.MeasureString(t.Value, axis.LabelStyle.Font).Width) + 4;

        private float XLabelsHeight(Axis axis, List<KeyValuePair<double, string>> ticks) =>
            !axis.LabelStyle.Enabled || ticks.Count == 0 ? 0 : ticks.Max(t => RotatedHeight(_g.MeasureString(t.Value, axis.LabelStyle.Font), axis.LabelStyle.Angle)) + 6;

        private float TitleRoom(Axis axis) => string.IsNullOrEmpty(axis.Title) ? 0 : axis.TitleFont.GetHeight(_g) + 4;

        private static double MinSpacing(List<Series> series)
        {
            var xs = series.SelectMany(s => s.Points).Select(p => p.XValue).Distinct().OrderBy(v => v).ToList();
            double min = double.MaxValue;
            for (int i = 1; i < xs.Count; i++) min = Math.Min(min, xs[i] - xs[i - 1]);
            return min == double.MaxValue || min <= 0 ? 1 : min;
        }

        // An axis range: Minimum/Maximum where set, otherwise the data (from zero for Y when the data
        // does not cross it), widened to whole intervals; the interval is Interval or a round one.
        private static Scale MakeScale(Axis axis, IEnumerable<double> values, bool isY, double margin, bool date, bool indexed, int ticks, Scale fallback = null)
        {
            var v = values.Where(d => !double.IsNaN(d) && !double.IsInfinity(d)).ToList();
            bool autoMin = double.IsNaN(axis.Minimum), autoMax = double.IsNaN(axis.Maximum);
            double lo, hi;
            if (v.Count > 0) { lo = v.Min() - margin; hi = v.Max() + margin; }
            else if (fallback != null) { lo = fallback.Min; hi = fallback.Max; }
            else { lo = 0; hi = date ? 1 : 100; if (date) lo = DateTime.Today.ToOADate(); }
            if (isY && autoMin && v.Count > 0 && lo > 0) lo = 0;
            if (isY && autoMax && v.Count > 0 && hi < 0) hi = 0;
            if (!autoMin) lo = axis.Minimum;
            if (!autoMax) hi = axis.Maximum;
            if (hi <= lo) { if (autoMax) hi = lo + (date ? 1 : Math.Max(1, Math.Abs(lo) * 0.1)); else lo = hi - (date ? 1 : Math.Max(1, Math.Abs(hi) * 0.1)); }
            double interval = axis.Interval > 0 ? axis.Interval : date ? DateInterval(hi - lo, ticks) : Nice((hi - lo) / ticks);
            if (indexed && axis.Interval <= 0) interval = Math.Max(1, Math.Round(interval));
            if (isY)
            {
                if (autoMin) lo = Math.Floor(lo / interval + 1e-9) * interval;
                if (autoMax) hi = Math.Ceiling(hi / interval - 1e-9) * interval;
            }
            return new Scale { Min = lo, Max = hi, Interval = interval, Date = date, Indexed = indexed };
        }

        private static double Nice(double raw)
        {
            if (raw <= 0 || double.IsNaN(raw)) return 1;
            double mag = Math.Pow(10, Math.Floor(Math.Log10(raw)));
            double f = raw / mag;
            return (f <= 1 ? 1 : f <= 2 ? 2 : f <= 5 ? 5 : 10) * mag;
        }

        private static double DateInterval(double rangeDays, int ticks)
        {
            double[] steps =
            {
                1 / 86400.0, 5 / 86400.0, 15 / 86400.0, 30 / 86400.0, 1 / 1440.0, 2 / 1440.0, 5 / 1440.0, 10 / 1440.0, 15 / 1440.0, 30 / 1440.0,
                1 / 24.0, 2 / 24.0, 3 / 24.0, 6 / 24.0, 12 / 24.0, 1, 2, 3, 7, 14, 30, 61, 91, 182, 365
            };
            foreach (double s in steps) if (rangeDays / s <= ticks) return s;
            return 365 * Nice(rangeDays / 365 / ticks);
        }

        private static IEnumerable<double> Ticks(Scale s)
        {
            double start = Math.Ceiling(s.Min / s.Interval - 1e-9) * s.Interval;
            for (int i = 0; i < 1000; i++)
            {
                double v = start + i * s.Interval;
                if (v > s.Max + s.Interval * 1e-9) yield break;
                yield return Math.Abs(v) < s.Interval * 1e-9 ? 0 : Math.Round(v, 10);
            }
        }

        // Tick text: the category name for text X values, the date in LabelStyle.Format for dates,
        // otherwise the number in LabelStyle.Format. Null drops the tick (an index with no category).
        private static string Label(Axis axis, Scale s, double v, Dictionary<int, string> categories)
        {
            string fmt = axis.LabelStyle.Format;
            if (s.Indexed)
                return categories != null && Math.Abs(v - Math.Round(v)) < 1e-9 && categories.TryGetValue((int)Math.Round(v), out string c) ? c : null;
            if (s.Date)
            {
                DateTime d = DateTime.FromOADate(v);
                return d.ToString(!string.IsNullOrEmpty(fmt) ? fmt : s.Interval >= 1 ? "d" : "g", CultureInfo.CurrentCulture);
            }
            return v.ToString(string.IsNullOrEmpty(fmt) ? "G" : fmt, CultureInfo.CurrentCulture);
        }
    }
}
