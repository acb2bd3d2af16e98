// Stand-in for Telerik UI for WPF's chart (RadCartesianChart, ScatterLineSeries, point selection), built on WPF
// panels and shapes: the members that 007's ConversionChartTableUserControl calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using System.Windows.Media;
using System.Windows.Shapes;
using Telerik.Charting;

namespace Telerik.Charting
{
    /// <summary>One item of a series' ItemsSource; setting IsSelected goes through the chart's selection behaviors.</summary>
    public class DataPoint
    {
        private bool isSelected;

        internal DataPoint(object dataItem, Telerik.Windows.Controls.ChartView.CartesianSeries presenter)
        {
            DataItem = dataItem;
            Presenter = presenter;
        }

        public object DataItem { get; }

        public Telerik.Windows.Controls.ChartView.CartesianSeries Presenter { get; }

        public bool IsSelected
        {
            get { return isSelected; }
            set
            {
                if (isSelected == value)
                    return;
                isSelected = value;
                Presenter.Chart?.OnPointSelectionChanged(this);
            }
        }

        internal void Deselect()
        {
            isSelected = false;
        }
    }
}

namespace Telerik.Windows.Controls.ChartView
{
    /// <summary>Lays its series over one another, scaled by its two axes.</summary>
    [ContentProperty("Series")]
    public class RadCartesianChart : Grid
    {
        public RadCartesianChart()
        {
            Series.CollectionChanged += OnSeriesChanged;
        }

        public LinearAxis HorizontalAxis { get; set; }

        public LinearAxis VerticalAxis { get; set; }

        /// <summary>
        /// Only ChartSelectionBehavior objects fit in this collection. Telerik's Behaviors
        /// collection also takes other chart behaviors, such as pan and zoom or tooltips.
        /// </summary>
        public Collection<ChartSelectionBehavior> Behaviors { get; } = new Collection<ChartSelectionBehavior>();

        public ObservableCollection<CartesianSeries> Series { get; } = new ObservableCollection<CartesianSeries>();

        private void OnSeriesChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            foreach (CartesianSeries series in e.OldItems ?? new CartesianSeries[0])
            {
                Children.Remove(series);
                series.Chart = null;
            }
            foreach (CartesianSeries series in e.NewItems ?? new CartesianSeries[0])
            {
                Children.Add(series);
                series.Chart = this;
            }
        }

        internal void OnPointSelectionChanged(DataPoint point)
        {
            var points = Series.OfType<ScatterLineSeries>().SelectMany(s => s.DataPoints).ToList();
            foreach (ChartSelectionBehavior behavior in Behaviors)
            {
                behavior.OnPointSelectionChanged(point, points);
            }
        }
    }

    /// <summary>Fits its range to the values plotted on it and maps a value onto a length.</summary>
    public class LinearAxis
    {
        private double minimum;
        private double maximum = 1.0;

        internal void Fit(IList<double> values)
        {
            minimum = values.Count > 0 ? values.Min() : 0.0;
            maximum = values.Count > 0 ? values.Max() : 1.0;
            if (maximum <= minimum)
            {
                maximum = minimum + 1.0;
            }
        }

        internal double Map(double value, double length)
        {
            return (value - minimum) / (maximum - minimum) * length;
        }
    }

    public enum ChartDataPointSelectionMode
    {
        Single,
        Multiple
    }

    /// <summary>Reports each change of the points' selection; in Single mode a newly selected point deselects the others.</summary>
    public class ChartSelectionBehavior
    {
        public ChartDataPointSelectionMode DataPointSelectionMode { get; set; }

        public event EventHandler<ChartSelectionChangedEventArgs> SelectionChanged;

        internal void OnPointSelectionChanged(DataPoint point, IEnumerable<DataPoint> points)
        {
            var added = new List<DataPoint>();
            var removed = new List<DataPoint>();
            if (point.IsSelected)
            {
                added.Add(point);
                if (DataPointSelectionMode == ChartDataPointSelectionMode.Single)
                {
                    foreach (DataPoint other in points.Where(p => p != point && p.IsSelected))
                    {
                        other.Deselect();
                        removed.Add(other);
                    }
                }
            }
            else
            {
                removed.Add(point);
            }
            SelectionChanged?.Invoke(this, new ChartSelectionChangedEventArgs(added, removed));
        }
    }

    public class ChartSelectionChangedEventArgs : EventArgs
    {
        public ChartSelectionChangedEventArgs(IList<DataPoint> addedPoints, IList<DataPoint> removedPoints)
        {
            AddedPoints = new ReadOnlyCollection<DataPoint>(addedPoints);
            RemovedPoints = new ReadOnlyCollection<DataPoint>(removedPoints);
        }

        public ReadOnlyCollection<DataPoint> AddedPoints { get; }

        public ReadOnlyCollection<DataPoint> RemovedPoints { get; }
    }

    public abstract class CartesianSeries : Panel
    {
        internal RadCartesianChart Chart { get; set; }

        protected override Size MeasureOverride(Size availableSize)
        {
            foreach (UIElement child in InternalChildren)
            {
                child.Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));
            }
            return new Size();
        }
    }

    /// <summary>
    /// Draws the items of ItemsSource as points joined by a line, in item order: each point is a ContentPresenter
    /// (Tag and Content are its DataPoint, ContentTemplate the PointTemplate) that a click selects or deselects.
    /// XValueBinding and YValueBinding name the items' properties that hold the coordinates.
    /// </summary>
    public class ScatterLineSeries : CartesianSeries
    {
        public static readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register(
            nameof(ItemsSource), typeof(IEnumerable), typeof(ScatterLineSeries),
            new PropertyMetadata(null, (d, e) => ((ScatterLineSeries)d).OnItemsSourceChanged(e.OldValue, e.NewValue)));

        private readonly List<DataPoint> points = new List<DataPoint>();
        private readonly Polyline line = new Polyline { Stroke = Brushes.SteelBlue, StrokeThickness = 2 };

        public IEnumerable ItemsSource
        {
            get { return (IEnumerable)GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }

        /// <summary>
        /// Here XValueBinding is a plain property name, read through TypeDescriptor on each arrange
        /// pass. A missing property or a null value leaves the point off the line and collapses its
        /// presenter. Telerik types this member as a DataPointBinding instead.
        /// </summary>
        public string XValueBinding { get; set; }

        public string YValueBinding { get; set; }

        public DataTemplate PointTemplate { get; set; }

        public IList<DataPoint> DataPoints
        {
            get { return points.AsReadOnly(); }
        }

        private void OnItemsSourceChanged(object oldValue, object newValue)
        {
            if (oldValue is INotifyCollectionChanged oldCollection)
                oldCollection.CollectionChanged -= OnItemsChanged;
            if (newValue is INotifyCollectionChanged newCollection)
                newCollection.CollectionChanged += OnItemsChanged;
            OnItemsChanged(this, null);
        }

        private void OnItemsChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            var previous = points.ToList();
            foreach (INotifyPropertyChanged item in previous.Select(p => p.DataItem).OfType<INotifyPropertyChanged>())
                item.PropertyChanged -= OnItemPropertyChanged;
            points.Clear();
            Children.Clear();
            Children.Add(line);
            foreach (object item in ItemsSource ?? new object[0])
            {
                DataPoint point = previous.FirstOrDefault(p => p.DataItem == item) ?? new DataPoint(item, this);
                points.Add(point);
                if (item is INotifyPropertyChanged notifier)
                    notifier.PropertyChanged += OnItemPropertyChanged;
                var presenter = new ContentPresenter { Content = point, ContentTemplate = PointTemplate, Tag = point };
                // A click toggles the point's selection even when the chart has no selection
                // behavior. In Telerik, clicking selects points only through a
                // ChartSelectionBehavior.
                presenter.MouseLeftButtonUp += (s, args) => point.IsSelected = !point.IsSelected;
                Children.Add(presenter);
            }
            InvalidateMeasure();
        }

        private void OnItemPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == XValueBinding || e.PropertyName == YValueBinding)
                InvalidateArrange();
        }

        private double? ReadValue(object item, string member)
        {
            object value = TypeDescriptor.GetProperties(item)[member]?.GetValue(item);
            return value == null ? (double?)null : Convert.ToDouble(value);
        }

        protected override Size ArrangeOverride(Size finalSize)
        {
            LinearAxis horizontal = Chart?.HorizontalAxis ?? new LinearAxis();
            LinearAxis vertical = Chart?.VerticalAxis ?? new LinearAxis();
            var located = new Dictionary<DataPoint, Point>();
            var xs = new List<double>();
            var ys = new List<double>();
            foreach (DataPoint point in points)
            {
                double? x = ReadValue(point.DataItem, XValueBinding);
                double? y = ReadValue(point.DataItem, YValueBinding);
                if (x.HasValue && y.HasValue)
                {
                    xs.Add(x.Value);
                    ys.Add(y.Value);
                    located[point] = new Point(x.Value, y.Value);
                }
            }
            horizontal.Fit(xs);
            vertical.Fit(ys);
            foreach (DataPoint point in located.Keys.ToList())
            {
                located[point] = new Point(horizontal.Map(located[point].X, finalSize.Width),
                    finalSize.Height - vertical.Map(located[point].Y, finalSize.Height));
            }
            // Points are replaced only when they move, so that the arrange pass they start ends.
            var linePoints = new PointCollection(points.Where(located.ContainsKey).Select(p => located[p]));
            if (!line.Points.SequenceEqual(linePoints))
                line.Points = linePoints;
            line.Arrange(new Rect(finalSize));
            foreach (ContentPresenter presenter in Children.OfType<ContentPresenter>())
            {
                Size size = presenter.DesiredSize;
                Point center;
                if (located.TryGetValue((DataPoint)presenter.Tag, out center))
                    presenter.Arrange(new Rect(new Point(center.X - size.Width / 2, center.Y - size.Height / 2), size));
                else
                    presenter.Arrange(new Rect());
            }
            return finalSize;
        }
    }
}

namespace Telerik.Windows.Controls
{
    public static class ChildrenOfTypeExtensions
    {
        /// <summary>All descendants of the element in the visual tree that are a T, depth first.</summary>
        public static IEnumerable<T> ChildrenOfType<T>(this DependencyObject element) where T : DependencyObject
        {
            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(element); i++)
            {
                DependencyObject child = VisualTreeHelper.GetChild(element, i);
                if (child is T match)
                    yield return match;
                foreach (T descendant in child.ChildrenOfType<T>())
                    yield return descendant;
            }
        }
    }
}
