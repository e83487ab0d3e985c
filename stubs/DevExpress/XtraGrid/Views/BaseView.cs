// Stand-in for DevExpress.XtraGrid.Views.Base: what the forms reach through any view of a grid.
// GridView is the only view there is; it does the work behind these members.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using DevExpress.XtraEditors;
using DevExpress.XtraGrid.Columns;

namespace DevExpress.XtraGrid.Views.Base
{
    public abstract class BaseView : Component, ISupportInitialize
    {
        public GridControl GridControl { get; set; }
        public string Name { get; set; }

        /// <summary>The bound DataView (a bound DataTable's DefaultView).</summary>
        public abstract object DataSource { get; }

        /// <summary>The editor open on a cell, or null.</summary>
        public abstract BaseEdit ActiveEditor { get; }

        /// <summary>Writes the open editor's changed value to its data row.</summary>
        public abstract bool PostEditor();

        /// <summary>Reads the grid's data source again and shows it.</summary>
        public abstract void RefreshData();

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }

    public abstract class ColumnView : BaseView
    {
        protected ColumnView()
        {
            ActiveFilter = new ViewFilter(this);
        }

        public GridColumnCollection Columns { get; } = new GridColumnCollection();
        public ViewFilter ActiveFilter { get; }

        public event FocusedRowChangedEventHandler FocusedRowChanged;

        /// <summary>Data rows have handles 0, 1, ... in shown order; group rows -1, -2, ...</summary>
        public abstract int FocusedRowHandle { get; }

        public abstract DataRow GetDataRow(int rowHandle);

        public abstract int[] GetSelectedRows();

        protected void OnFocusedRowChanged()
        {
            if (FocusedRowChanged != null)
                FocusedRowChanged(this, new FocusedRowChangedEventArgs());
        }
    }

    /// <summary>The view's row filters: a row is shown when it fits every filter's expression.</summary>
    public class ViewFilter
    {
        readonly ColumnView view;
        internal readonly List<ColumnFilterInfo> Filters = new List<ColumnFilterInfo>();

        internal ViewFilter(ColumnView view)
        {
            this.view = view;
        }

        public int Count
        {
            get { return Filters.Count; }
        }

        public void Add(GridColumn column, ColumnFilterInfo filter)
        {
            DataView rows = view.DataSource as DataView;
            if (rows != null)
                rows.Table.Select(filter.FilterString); // an expression that doesn't evaluate throws here
            Filters.Add(filter);
            view.RefreshData();
        }
    }

    public class FocusedRowChangedEventArgs : EventArgs
    {
    }

    public delegate void FocusedRowChangedEventHandler(object sender, FocusedRowChangedEventArgs e);
}
