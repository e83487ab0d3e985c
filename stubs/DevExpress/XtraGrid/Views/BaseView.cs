// Stand-in for DevExpress.XtraGrid.Views.Base: what the forms reach through any view of a grid.
// GridView is the only view there is; it does the work behind these members.
using System;
using System.ComponentModel;
using System.Data;
using DevExpress.XtraGrid.Columns;

namespace DevExpress.XtraGrid.Views.Base
{
    public abstract class BaseView : Component, ISupportInitialize
    {
        public GridControl GridControl { get; set; }
        public string Name { get; set; }

        /// <summary>The bound DataView (a bound DataTable's DefaultView).</summary>
        public abstract object DataSource { get; }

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
        public GridColumnCollection Columns { get; } = new GridColumnCollection();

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

    public class FocusedRowChangedEventArgs : EventArgs
    {
    }

    public delegate void FocusedRowChangedEventHandler(object sender, FocusedRowChangedEventArgs e);
}
