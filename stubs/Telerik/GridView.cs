// Stand-in for Telerik UI for WPF's grid (RadGridView and its events), built on WPF's DataGrid: the members that
// 007's ConversionChartTableUserControl calls.
using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Markup;
using Telerik.Windows.Controls.GridView;

namespace Telerik.Windows.Controls
{
    /// <summary>
    /// A DataGrid that raises CellValidating before an edited cell is committed, Deleting before the Delete command
    /// removes the selected rows, and SelectionChanging with the added and removed items of a selection change.
    /// </summary>
    public class RadGridView : DataGrid
    {
        public RadGridView()
        {
            CommandManager.AddPreviewExecutedHandler(this, OnPreviewExecuted);
        }

        /// <summary>The stand-in has no group panel, so the setting has nothing to show or hide.</summary>
        public bool ShowGroupPanel { get; set; }

        public event EventHandler<GridViewCellValidatingEventArgs> CellValidating;

        public event EventHandler<GridViewDeletingEventArgs> Deleting;

        public event EventHandler<SelectionChangingEventArgs> SelectionChanging;

        /// <summary>A commit is refused when a CellValidating handler marks the event handled.</summary>
        protected override void OnCellEditEnding(DataGridCellEditEndingEventArgs e)
        {
            if (e.EditAction == DataGridEditAction.Commit && e.Column is GridViewDataColumn column)
            {
                var args = new GridViewCellValidatingEventArgs(new GridViewCell(column), new GridViewRow(e.Row.Item),
                    (e.EditingElement as TextBox)?.Text);
                CellValidating?.Invoke(this, args);
                if (args.Handled)
                {
                    e.Cancel = true;
                }
            }
            base.OnCellEditEnding(e);
        }

        protected override void OnSelectionChanged(SelectionChangedEventArgs e)
        {
            SelectionChanging?.Invoke(this, new SelectionChangingEventArgs(e.AddedItems, e.RemovedItems));
            base.OnSelectionChanged(e);
        }

        private void OnPreviewExecuted(object sender, ExecutedRoutedEventArgs e)
        {
            if (e.Command == DeleteCommand)
            {
                var args = new GridViewDeletingEventArgs();
                Deleting?.Invoke(this, args);
                e.Handled = args.Cancel;
            }
        }
    }

    /// <summary>A text column bound to a member of the row item; x:Name gives its Name.</summary>
    [RuntimeNameProperty("Name")]
    public class GridViewDataColumn : DataGridTextColumn
    {
        public string Name { get; set; }

        public Binding DataMemberBinding
        {
            get { return Binding as Binding; }
            set { Binding = value; }
        }

        /// <summary>The bound member's path, or the Name when the column is not bound.</summary>
        public string UniqueName
        {
            get { return DataMemberBinding?.Path?.Path ?? Name; }
        }
    }

    public class SelectionChangingEventArgs : EventArgs
    {
        public SelectionChangingEventArgs(IList addedItems, IList removedItems)
        {
            AddedItems = addedItems;
            RemovedItems = removedItems;
        }

        public IList AddedItems { get; }

        public IList RemovedItems { get; }
    }
}

namespace Telerik.Windows.Controls.GridView
{
    public class GridViewCell
    {
        public GridViewCell(GridViewDataColumn column)
        {
            Column = column;
        }

        public GridViewDataColumn Column { get; }
    }

    public class GridViewRow
    {
        public GridViewRow(object item)
        {
            Item = item;
        }

        public object Item { get; }
    }

    /// <summary>NewValue is the text entered in the cell.</summary>
    public class GridViewCellValidatingEventArgs : EventArgs
    {
        public GridViewCellValidatingEventArgs(GridViewCell cell, GridViewRow row, object newValue)
        {
            Cell = cell;
            Row = row;
            NewValue = newValue;
        }

        public GridViewCell Cell { get; }

        public GridViewRow Row { get; }

        public object NewValue { get; }

        public bool Handled { get; set; }
    }

    public class GridViewDeletingEventArgs : CancelEventArgs
    {
    }
}
