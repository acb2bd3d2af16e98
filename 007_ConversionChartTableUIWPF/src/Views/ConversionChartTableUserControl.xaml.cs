/*
 * Keeps a grid (RadGridView1) and a chart in step. Selecting a chart point selects its table item,
 * scrolls the grid to it and raises the point's z-order, and grid selection changes mark the
 * matching chart points. Cell validation is passed to the view model, and deletes are turned into
 * the view model's remove command. ViewModel follows DataContext through DataContextChanged. Point
 * colours come from static brushes on ChartColorItemConvertor that the constructor fills from this
 * control's resources.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using ConversionChartTable.UI.WPF.Converters;
using ConversionChartTable.UI.WPF.ViewModels;
using HMI.UI.Utils;
using Telerik.Charting;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.ChartView;
using Telerik.Windows.Controls.GridView;

namespace ConversionChartTable.UI.WPF.Views
{
    /// <summary>
    /// Interaktionslogik für ConversionChartTableUserControl.xaml
    /// </summary>
    public partial class ConversionChartTableUserControl : UserControl
    {
        /// <summary>
        /// Null whenever DataContext is not a ConversionChartTableViewModel.
        /// </summary>
        public ConversionChartTableViewModel ViewModel { get; set; }

        public ConversionChartTableUserControl()
        {
            InitializeComponent();

            // Has to run after InitializeComponent, which loads the Resources read here.
            InitializeChartPointColors();
            
            DataContextChanged += ConversionChartTableUserControl_DataContextChanged;
        }

        private void ConversionChartTableUserControl_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            ViewModel = DataContext as ConversionChartTableViewModel;
        }


        private void InitializeChartPointColors()
        {
            // These are static fields, so the brushes of the most recently constructed control
            // apply to every use of the converter.
            ChartColorItemConvertor.normalBrush = (SolidColorBrush)Resources["ChartPointColorBrush"];
            ChartColorItemConvertor.selectedBrush = (SolidColorBrush)Resources["ChartSelectedPointColorBrush"];
        }

        private void RadGridView1_CellValidating(object sender, GridViewCellValidatingEventArgs e)
        {
            ConversionChartTableViewModel.ColumnId columnId = this.GetColumnId(e.Cell.Column.Name);
            // Column.Name picks the ColumnId, while UniqueName is passed on unchanged. When the
            // view model rejects the value, the event is marked handled and the grid's edit is
            // discarded.
            if (!((ConversionChartTableViewModel)DataContext).OnCellValidating((ConversionChartTableItem)e.Row.Item, e.NewValue, columnId, e.Cell.Column.UniqueName))
            {
                e.Handled = true;
                RadGridView1.CancelEdit();
            }
        }

        private ConversionChartTableViewModel.ColumnId GetColumnId(string columnName)
        {
            ConversionChartTableViewModel.ColumnId returnId = ConversionChartTableViewModel.ColumnId.SensorUnit;
            // Any name other than the two listed, e.g. an empty string, maps to SensorUnit.
            switch (columnName)
            {
                case "SensorUnit":
                    returnId = ConversionChartTableViewModel.ColumnId.SensorUnit;
                    break;
                case "ConversionUnit":
                    returnId = ConversionChartTableViewModel.ColumnId.ConversionUnit;
                    break;
                default:
                    returnId = ConversionChartTableViewModel.ColumnId.SensorUnit;
                    break;
            }
            return returnId;
        }

        /// <summary>
        /// This method is to add a further control to the rightmost panel of the convertertool.
        /// </summary>
        public void SetExternalControl(UserControl u)
        {            
            // Each call appends another child; nothing is removed.
            ExternalControl.Children.Add(u);
        }

        private void TextBlock_Loaded_Sensor_ColumnHeader(object sender, RoutedEventArgs e)
        {
            var textBlock = (TextBlock)sender;
            // Binds the header to the ViewModel captured when the header loads; if ViewModel is
            // still null at that moment, the binding has no source.
            textBlock.DataContext = ViewModel;

            var bindingExpression = new Binding("Sensor_ColumnHeader");
            textBlock.SetBinding(TextBlock.TextProperty, bindingExpression);
        }

        private void TextBlock_Loaded_Conversion_ColumnHeader(object sender, RoutedEventArgs e)
        {
            var textBlock = (TextBlock)sender;
            textBlock.DataContext = ViewModel;

            var bindingExpression = new Binding("Conversion_ColumnHeader");
            textBlock.SetBinding(TextBlock.TextProperty, bindingExpression);
        }

        private void RadGridView1_Deleting(object sender, GridViewDeletingEventArgs e)
        {
            // Cancelling the grid's own delete means rows are removed only through the view model
            // command; if ViewModel or the command is null, nothing is deleted.
            e.Cancel = true;

            // Execute Remove command in our ViewModel manually
            ViewModel?.DefaultRemoveRowCommand?.Execute(null);
        }

        /// <summary>
        /// Finds the ContentPresenter associated with the specified DataPoint.
        /// </summary>
        /// <param name="dataPoint">The data point.</param>
        /// <returns></returns>
        private ContentPresenter FindChartPointContentPresenter(DataPoint dataPoint)
        {
            // Returns null for series other than ScatterLineSeries, or when no presenter's Tag is
            // this exact point object.
            ContentPresenter result = null;

            // ContentPresenter that corresponds to our DataPoint is visualized only if its series is a ScatterLineSeries
            if (dataPoint.Presenter is ScatterLineSeries)
            {
                var scatterLine = (ScatterLineSeries)dataPoint.Presenter;

                // Find the visual ContentPresenter element associated with the dataPoint object
                result = scatterLine.ChildrenOfType<ContentPresenter>().Where(cp => cp.Tag == dataPoint).FirstOrDefault();
            }

            return result;
        }

        private void ChartSelectionBehavior_SelectionChanged(object sender, ChartSelectionChangedEventArgs e)
        {
            // Cleared first, so a change that only removes points leaves no selected row.
            ViewModel.SelectedRowItem = null;
            DataPoint dataPoint = null;
            
                // Only the first removed point and the first added point are handled.
                if (e.RemovedPoints.Count > 0)
            {
                dataPoint = e.RemovedPoints[0];
                var item = dataPoint?.DataItem as ConversionChartTableItem;
                if (item != null)
                {
                    item.IsSelected = false;
                }

                var removedPoint = FindChartPointContentPresenter(dataPoint);
                if (removedPoint != null)
                {
                    // Z-index 0 returns the deselected point to the normal drawing order.
                    Panel.SetZIndex(removedPoint, 0);
                }
            }

            if (e.AddedPoints.Count > 0)
            {
                dataPoint = e.AddedPoints[0];
                var item = dataPoint?.DataItem as ConversionChartTableItem;
                if (item != null)
                {
                    RadGridView1.ScrollIntoView(item);
                    item.IsSelected = true;
                }
                // Set even when the point's data item is not a ConversionChartTableItem, in which
                // case it stays null.
                ViewModel.SelectedRowItem = item;

                var addedPoint = FindChartPointContentPresenter(dataPoint);
                if (addedPoint != null)
                {
                    // int.MaxValue draws the selected point above all neighbouring points.
                    Panel.SetZIndex(addedPoint, int.MaxValue);
                }
            }
        }

        private void OnGridSelectionChanged(object sender, SelectionChangingEventArgs e)
        {
            // These sequences are lazy, so each Contains call below enumerates the event's item
            // list again.
            var addedItems = e.AddedItems.OfType<ConversionChartTableItem>();
            var removedItems = e.RemovedItems.OfType<ConversionChartTableItem>();

            var series = chart.Series.OfType<CartesianSeries>();
            foreach (var s in series)
            {
                // The as cast yields null for other series types, which are then skipped.
                var scatterLineSeries = s as ScatterLineSeries;

                var datapoints = scatterLineSeries?.DataPoints;
                if (datapoints != null)
                {
                    foreach (var datapoint in datapoints)
                    {
                        var item = datapoint.DataItem;
                        if (addedItems.Contains(item))
                        {
                            datapoint.IsSelected = true;
                        }
                        // The removed check runs second, so an item that appears in both lists
                        // ends up with its point unselected.
                        if (removedItems.Contains(item))
                        {
                            datapoint.IsSelected = false;
                        }
                    }
                }
            }
        }
    }
}
