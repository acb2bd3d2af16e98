// Stand-in for ComponentOne's C1Chart (C1.Win.C1Chart): the members that 013's CGDCCurrentOutput calls. The chart
// is a ZedGraph control: its series, axes and axis titles are handed on to ZedGraph's pane, which draws them; the
// image labels are drawn over ZedGraph's picture at their data coordinates, with their tooltips.
// PropBag takes the chart's saved settings as XML: <PropBag><AxisX Min="…" Max="…" Text="…"/><AxisY …/></PropBag>.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using ZedGraph;

namespace C1.Win.C1Chart
{
    public enum SymbolShapeEnum
    {
        None,
        Box
    }

    public enum AttachMethodEnum
    {
        DataCoordinate
    }

    public enum LabelCompassEnum
    {
        East,
        West
    }

    /// <summary>Text turned by a quarter turn counterclockwise per step.</summary>
    public enum RotationEnum
    {
        Rotate0,
        Rotate90
    }

    /// <summary>A ZedGraph control that draws the chart's series, axes and labels.</summary>
    public class C1Chart : ZedGraphControl, ISupportInitialize
    {
        private readonly System.Windows.Forms.ToolTip labelToolTip = new System.Windows.Forms.ToolTip();
        private readonly Dictionary<Label, RectangleF> drawnLabels = new Dictionary<Label, RectangleF>();
        private string propBag;

        public C1Chart()
        {
            ChartArea = new Area(this);
            ChartGroups = new ReadOnlyCollection<ChartGroup>(new[] { new ChartGroup(this) });
        }

        public Area ChartArea { get; }

        public ReadOnlyCollection<ChartGroup> ChartGroups { get; }

        public ChartLabels ChartLabels { get; } = new ChartLabels();

        public ChartToolTip ToolTip { get; } = new ChartToolTip();

        /// <summary>Applies the axis settings of the XML given; an empty text changes nothing.</summary>
        public string PropBag
        {
            get { return propBag; }
            set
            {
                propBag = value;
                if (string.IsNullOrEmpty(value))
                    return;
                XElement bag = XElement.Parse(value);
                ChartArea.AxisX.Load(bag.Element("AxisX"));
                ChartArea.AxisY.Load(bag.Element("AxisY"));
            }
        }

        /// <summary>The designer brackets its settings with BeginInit/EndInit; the chart defers nothing.</summary>
        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        internal void Changed()
        {
            Invalidate();
        }

        /// <summary>Puts the series, axes and titles into ZedGraph's pane and lets ZedGraph scale the free axis ends.</summary>
        internal GraphPane UpdatePane()
        {
            GraphPane pane = GraphPane;
            pane.Title.IsVisible = false;
            pane.Legend.IsVisible = false;
            pane.Border.IsVisible = false;
            pane.Fill = new Fill(BackColor);
            pane.Chart.Fill = new Fill(BackColor);
            pane.CurveList.Clear();
            foreach (ChartDataSeries series in ChartGroups[0].ChartData.SeriesList)
            {
                int count = Math.Min(series.X.Length, series.Y.Length);
                pane.AddCurve(null, series.X.ToArray().Take(count).ToArray(), series.Y.ToArray().Take(count).ToArray(),
                    series.LineStyle.Color, series.SymbolStyle.Shape == SymbolShapeEnum.None ? SymbolType.None : SymbolType.Square);
            }
            pane.GraphObjList.Clear();
            ChartArea.AxisX.Apply(pane.XAxis, pane, true);
            ChartArea.AxisY.Apply(pane.YAxis, pane, false);
            pane.AxisChange();
            return pane;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            GraphPane pane = UpdatePane();
            base.OnPaint(e);
            drawnLabels.Clear();
            foreach (Label label in ChartLabels.LabelsCollection.Where(l => l.Visible && l.Image != null))
            {
                PointF point = pane.GeneralTransform(label.AttachMethodData.X, label.AttachMethodData.Y, CoordType.AxisXYScale);
                float left = label.Compass == LabelCompassEnum.East ? point.X + label.Offset : point.X - label.Offset - label.Size.Width;
                var box = new RectangleF(left, point.Y - label.Size.Height / 2f, label.Size.Width, label.Size.Height);
                if (label.Connected)
                    e.Graphics.DrawLine(Pens.Black, point, new PointF(label.Compass == LabelCompassEnum.East ? box.Left : box.Right, point.Y));
                e.Graphics.DrawImage(label.Image, box);
                drawnLabels[label] = box;
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            string text = ToolTip.Enabled
                ? drawnLabels.Where(l => l.Value.Contains(e.Location)).Select(l => l.Key.TooltipText).FirstOrDefault()
                : null;
            if (labelToolTip.GetToolTip(this) != (text ?? string.Empty))
                labelToolTip.SetToolTip(this, text);
        }
    }

    public class ChartToolTip
    {
        public bool Enabled { get; set; }
    }

    public class Area
    {
        internal Area(C1Chart chart)
        {
            AxisX = new Axis(chart, RotationEnum.Rotate0);
            AxisY = new Axis(chart, RotationEnum.Rotate90);
        }

        public Axis AxisX { get; }

        public Axis AxisY { get; }
    }

    /// <summary>
    /// An axis whose ends are set or, until they are, scaled by ZedGraph to the data. Its title (Text) stands inside
    /// the plot at the axis' start (Near), middle (Center) or end (Far).
    /// </summary>
    public class Axis
    {
        private readonly C1Chart chart;
        private double? min;
        private double? max;
        private StringAlignment alignment = StringAlignment.Center;
        private string text;
        private RotationEnum rotation;

        internal Axis(C1Chart chart, RotationEnum rotation)
        {
            this.chart = chart;
            this.rotation = rotation;
        }

        public double Min
        {
            get { return min ?? Scale.Min; }
            set { min = value; chart.Changed(); }
        }

        public double Max
        {
            get { return max ?? Scale.Max; }
            set { max = value; chart.Changed(); }
        }

        public StringAlignment Alignment
        {
            get { return alignment; }
            set { alignment = value; chart.Changed(); }
        }

        public string Text
        {
            get { return text; }
            set { text = value; chart.Changed(); }
        }

        public RotationEnum Rotation
        {
            get { return rotation; }
            set { rotation = value; chart.Changed(); }
        }

        private Scale Scale
        {
            get
            {
                GraphPane pane = chart.UpdatePane();
                return this == chart.ChartArea.AxisX ? pane.XAxis.Scale : pane.YAxis.Scale;
            }
        }

        internal void Load(XElement settings)
        {
            if (settings == null)
                return;
            if (settings.Attribute("Min") != null)
                Min = double.Parse((string)settings.Attribute("Min"), CultureInfo.InvariantCulture);
            if (settings.Attribute("Max") != null)
                Max = double.Parse((string)settings.Attribute("Max"), CultureInfo.InvariantCulture);
            if (settings.Attribute("Text") != null)
                Text = (string)settings.Attribute("Text");
        }

        internal void Apply(ZedGraph.Axis axis, GraphPane pane, bool horizontal)
        {
            axis.Scale.MinAuto = !min.HasValue;
            axis.Scale.MaxAuto = !max.HasValue;
            axis.Scale.Min = min ?? axis.Scale.Min;
            axis.Scale.Max = max ?? axis.Scale.Max;
            axis.Title.IsVisible = false;
            if (string.IsNullOrEmpty(text))
                return;
            double along = alignment == StringAlignment.Near ? 0.0 : alignment == StringAlignment.Center ? 0.5 : 1.0;
            TextObj title = horizontal
                ? new TextObj(text, along, 1.0, CoordType.ChartFraction,
                    alignment == StringAlignment.Near ? AlignH.Left : alignment == StringAlignment.Center ? AlignH.Center : AlignH.Right, AlignV.Bottom)
                : new TextObj(text, 0.0, 1.0 - along, CoordType.ChartFraction, AlignH.Left,
                    alignment == StringAlignment.Near ? AlignV.Bottom : alignment == StringAlignment.Center ? AlignV.Center : AlignV.Top);
            title.FontSpec.Angle = rotation == RotationEnum.Rotate90 ? 90f : 0f;
            title.FontSpec.Border.IsVisible = false;
            title.FontSpec.Fill.IsVisible = false;
            pane.GraphObjList.Add(title);
        }
    }

    public class ChartGroup
    {
        internal ChartGroup(C1Chart chart)
        {
            ChartData = new ChartData(chart);
        }

        public ChartData ChartData { get; }
    }

    public class ChartData
    {
        internal ChartData(C1Chart chart)
        {
            SeriesList = new ChartDataSeriesCollection(chart);
        }

        public ChartDataSeriesCollection SeriesList { get; }
    }

    public class ChartDataSeriesCollection : Collection<ChartDataSeries>
    {
        private readonly C1Chart chart;

        internal ChartDataSeriesCollection(C1Chart chart)
        {
            this.chart = chart;
        }

        protected override void InsertItem(int index, ChartDataSeries item)
        {
            base.InsertItem(index, item);
            chart.Changed();
        }

        protected override void ClearItems()
        {
            base.ClearItems();
            chart.Changed();
        }
    }

    /// <summary>A line through the points (X(i), Y(i)).</summary>
    public class ChartDataSeries
    {
        public ChartDataArray X { get; } = new ChartDataArray();

        public ChartDataArray Y { get; } = new ChartDataArray();

        public LineStyle LineStyle { get; } = new LineStyle();

        public SymbolStyle SymbolStyle { get; } = new SymbolStyle();
    }

    public class ChartDataArray
    {
        private readonly List<double> values = new List<double>();

        public int Length
        {
            get { return values.Count; }
        }

        public double this[int index]
        {
            get { return values[index]; }
            set { values[index] = value; }
        }

        /// <summary>Appends the value and returns its index.</summary>
        public int Add(double value)
        {
            values.Add(value);
            return values.Count - 1;
        }

        public void Insert(int index, double value)
        {
            values.Insert(index, value);
        }

        internal double[] ToArray()
        {
            return values.ToArray();
        }
    }

    public class LineStyle
    {
        public Color Color { get; set; } = Color.Black;
    }

    public class SymbolStyle
    {
        public SymbolShapeEnum Shape { get; set; } = SymbolShapeEnum.Box;
    }

    public class ChartLabels
    {
        public LabelsCollection LabelsCollection { get; } = new LabelsCollection();
    }

    public class LabelsCollection : Collection<Label>
    {
        public Label AddNewLabel()
        {
            var label = new Label();
            Add(label);
            return label;
        }
    }

    /// <summary>
    /// An image of the given Size placed at a data point (AttachMethodData.X/Y) on the side that Compass names, Offset
    /// pixels away, joined to the point by a line when Connected. The chart's labels show images only, so the text
    /// colour of their Style has nothing to colour.
    /// </summary>
    public class Label
    {
        public Size Size { get; set; }

        public Image Image { get; set; }

        public Style Style { get; } = new Style();

        public AttachMethodEnum AttachMethod { get; set; }

        public AttachMethodData AttachMethodData { get; } = new AttachMethodData();

        public bool Visible { get; set; }

        public bool Connected { get; set; }

        public int Offset { get; set; }

        public LabelCompassEnum Compass { get; set; }

        public string TooltipText { get; set; }
    }

    public class Style
    {
        public Color ForeColor { get; set; }
    }

    /// <summary>The data point of a label, on the axes of chart group GroupIndex (the chart has group 0).</summary>
    public class AttachMethodData
    {
        public int GroupIndex { get; set; }

        public double X { get; set; }

        public double Y { get; set; }
    }
}
