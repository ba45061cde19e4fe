// Stand-in for the chart control of System.Windows.Forms.DataVisualization (Mono ships that
// assembly as an empty shell whose Chart throws NotImplementedException). A renderer is not
// rebuilt here: the chart keeps its areas, legends and series with their points, and draws each
// series as a plain polyline scaled to the control. Only the members the windows use.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;

namespace System.Windows.Forms.DataVisualization.Charting
{
    /// <summary>
    /// Holds the chart's areas, legends and series as plain objects whose styling setters only
    /// store their values, and paints each series as one polyline. SeriesCollection hands the chart
    /// to the point collection of each series it adds. As a result, AddXY and DataBindXY on those
    /// points repaint the chart.
    /// </summary>
    public enum GradientStyle { None, TopBottom }
    public enum ChartDashStyle { NotSet, Solid }
    public enum BorderSkinStyle { None, Emboss }
    public enum DateTimeIntervalType { Auto, Minutes }
    public enum Docking { Top, Right, Bottom, Left }
    public enum SeriesChartType { Point, Line }
    public enum ChartValueType { Auto, Single, DateTime }
    public enum ScrollBarButtonType { ThumbTracker, SmallDecrement, SmallIncrement, LargeDecrement, LargeIncrement, ZoomReset }

    public class ScrollBarEventArgs : EventArgs
    {
        public ScrollBarEventArgs(ScrollBarButtonType buttonType) { ButtonType = buttonType; }
        public ScrollBarButtonType ButtonType { get; private set; }
        public bool IsHandled { get; set; }
    }

    public class BorderSkin
    {
        public GradientStyle BackGradientStyle { get; set; }
        public ChartDashStyle BorderDashStyle { get; set; }
        public int BorderWidth { get; set; }
        public BorderSkinStyle SkinStyle { get; set; }
    }

    public class LabelStyle
    {
        public Font Font { get; set; }
        public string Format { get; set; }
    }

    public class Grid { public Color LineColor { get; set; } }

    public class AxisScrollBar
    {
        public Color BackColor { get; set; }
        public Color ButtonColor { get; set; }
        public Color LineColor { get; set; }
    }

    public class AxisScaleView
    {
        public double MinSize { get; set; }
        public DateTimeIntervalType MinSizeType { get; set; }
        public DateTimeIntervalType SmallScrollMinSizeType { get; set; }
        /// <summary>
        /// Nothing here sets this to true, so it is always false and ZoomReset has no effect; in
        /// the library it reports a zoomed view and ZoomReset restores an earlier one.
        /// </summary>
        public bool IsZoomed { get; private set; }
        public void ZoomReset() { IsZoomed = false; }
    }

    public class Axis
    {
        public Color InterlacedColor { get; set; }
        public bool IsMarginVisible { get; set; }
        public int LabelAutoFitMaxFontSize { get; set; }
        public bool IsLabelAutoFit { get; set; }
        public LabelStyle LabelStyle { get; } = new LabelStyle();
        public Grid MajorGrid { get; } = new Grid();
        public AxisScaleView ScaleView { get; } = new AxisScaleView();
        public AxisScrollBar ScrollBar { get; } = new AxisScrollBar();
    }

    public class Cursor
    {
        public DateTimeIntervalType IntervalType { get; set; }
        public bool IsUserSelectionEnabled { get; set; }
        public Color LineColor { get; set; }
        public Color SelectionColor { get; set; }
    }

    public class ChartArea
    {
        public string Name { get; set; }
        public Axis AxisX { get; } = new Axis();
        public Axis AxisY { get; } = new Axis();
        public Cursor CursorX { get; } = new Cursor();
        public Cursor CursorY { get; } = new Cursor();
        public Color BackColor { get; set; }
        public GradientStyle BackGradientStyle { get; set; }
        public Color BackSecondaryColor { get; set; }
        public Color BorderColor { get; set; }
        public ChartDashStyle BorderDashStyle { get; set; }
    }

    public class Legend
    {
        public string Name { get; set; }
        public StringAlignment Alignment { get; set; }
        public Color BackColor { get; set; }
        public Docking Docking { get; set; }
        public Font Font { get; set; }
        public bool IsTextAutoFit { get; set; }
    }

    public class DataPoint
    {
        public DataPoint(double x, double[] y) { XValue = x; YValues = y; }
        public double XValue { get; set; }
        public double[] YValues { get; set; }
    }

    /// <summary>Points of a series; dates are kept as OLE automation dates, as the chart does.</summary>
    public class DataPointCollection : List<DataPoint>
    {
        internal Control _owner;
        internal DataPointCollection(Control owner) { _owner = owner; }

        private static double ToDouble(object v) { return v is DateTime ? ((DateTime)v).ToOADate() : Convert.ToDouble(v); }

        public int AddXY(object xValue, params object[] yValue)
        {
            var y = new double[yValue.Length];
            for (int i = 0; i < y.Length; i++) y[i] = ToDouble(yValue[i]);
            Add(new DataPoint(ToDouble(xValue), y));
            if (_owner != null) _owner.Invalidate();
            return Count - 1;
        }

        /// <summary>Replaces the points with one per x value, y taken from the same position.</summary>
        public void DataBindXY(IEnumerable xValue, params IEnumerable[] yValues)
        {
            Clear();
            var ys = new List<IEnumerator>();
            foreach (IEnumerable y in yValues) ys.Add(y.GetEnumerator());
            foreach (object x in xValue)
            {
                var y = new object[ys.Count];
                for (int i = 0; i < ys.Count; i++) { ys[i].MoveNext(); y[i] = ys[i].Current; }
                AddXY(x, y);
            }
        }
    }

    public class Series
    {
        public Series() : this(null, null) { }
        public Series(string name) : this(name, null) { }
        internal Series(string name, Control owner) { Name = name; Points = new DataPointCollection(owner); BorderWidth = 1; Color = Color.SteelBlue; }
        public string Name { get; set; }
        public string ChartArea { get; set; }
        public string Legend { get; set; }
        public SeriesChartType ChartType { get; set; }
        public Color Color { get; set; }
        public int BorderWidth { get; set; }
        public string ToolTip { get; set; }
        public ChartValueType XValueType { get; set; }
        public ChartValueType YValueType { get; set; }
        public DataPointCollection Points { get; private set; }
    }

    public class NamedCollection<T> : List<T>
    {
        private readonly Func<T, string> _name;
        internal NamedCollection(Func<T, string> name) { _name = name; }
        public T this[string name]
        {
            get
            {
                foreach (T item in this) if (_name(item) == name) return item;
                throw new ArgumentException("No element named " + name);
            }
        }
    }

    public class SeriesCollection : NamedCollection<Series>
    {
        private readonly Control _owner;
        internal SeriesCollection(Control owner) : base(s => s.Name) { _owner = owner; }
        public new void Add(Series item) { item.Points._owner = _owner; base.Add(item); }
        public Series Add(string name) { var s = new Series(name, _owner); base.Add(s); return s; }
    }

    public class Chart : Control, ISupportInitialize
    {
        public Chart()
        {
            Series = new SeriesCollection(this);
            ChartAreas = new NamedCollection<ChartArea>(a => a.Name);
            Legends = new NamedCollection<Legend>(l => l.Name);
            BorderSkin = new BorderSkin();
            SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint | ControlStyles.ResizeRedraw, true);
        }

        public SeriesCollection Series { get; private set; }
        public NamedCollection<ChartArea> ChartAreas { get; private set; }
        public NamedCollection<Legend> Legends { get; private set; }
        public BorderSkin BorderSkin { get; private set; }
        public GradientStyle BackGradientStyle { get; set; }
        public Color BackSecondaryColor { get; set; }
        public Color BorderlineColor { get; set; }
        public ChartDashStyle BorderlineDashStyle { get; set; }
        public int BorderlineWidth { get; set; }

        /// <summary>
        /// Nothing here raises this event, since no scroll bars are drawn; the library raises it
        /// when an axis scroll bar is clicked.
        /// </summary>
        public event EventHandler<ScrollBarEventArgs> AxisScrollBarClicked;

        protected virtual void OnAxisScrollBarClicked(ScrollBarEventArgs e)
        {
            var h = AxisScrollBarClicked;
            if (h != null) h(this, e);
        }

        public void BeginInit() { }
        public void EndInit() { Invalidate(); }

        /// <summary>
        /// Unlike the library, this draws no axes, grid, labels, legend, markers or background and
        /// ignores the chart type. All series share one scale taken from their first y values,
        /// inset 10 pixels from the edge, and a series with fewer than two points is skipped.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            double x0 = double.MaxValue, x1 = double.MinValue, y0 = double.MaxValue, y1 = double.MinValue;
            foreach (Series s in Series)
                foreach (DataPoint p in s.Points)
                {
                    x0 = Math.Min(x0, p.XValue); x1 = Math.Max(x1, p.XValue);
                    y0 = Math.Min(y0, p.YValues[0]); y1 = Math.Max(y1, p.YValues[0]);
                }
            if (x0 > x1) return;
            Rectangle r = Rectangle.Inflate(ClientRectangle, -10, -10);
            double dx = x1 > x0 ? x1 - x0 : 1, dy = y1 > y0 ? y1 - y0 : 1;
            foreach (Series s in Series)
            {
                if (s.Points.Count < 2) continue;
                var pts = new PointF[s.Points.Count];
                for (int i = 0; i < pts.Length; i++)
                    pts[i] = new PointF(r.Left + (float)((s.Points[i].XValue - x0) / dx * r.Width), r.Bottom - (float)((s.Points[i].YValues[0] - y0) / dy * r.Height));
                using (var pen = new Pen(s.Color, s.BorderWidth)) e.Graphics.DrawLines(pen, pts);
            }
        }
    }
}
