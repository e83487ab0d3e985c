// Stand-in for DevExpress.XtraGrid.Views.Grid.GridView: shows the grid control's DataTable or DataView
// in its DataGridView, sorted and grouped as set, and maps row handles to the DataView's rows.
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;

namespace DevExpress.XtraGrid.Views.Grid
{
    public class GridView : ColumnView
    {
        const int NoRow = int.MinValue;

        DataView dataView;
        readonly List<DataRow> rows = new List<DataRow>();        // handle -> row
        readonly List<Group> groups = new List<Group>();          // handle -(i + 1) -> group
        readonly List<int> shown = new List<int>();               // DataGridView row -> handle
        int focused = NoRow;
        bool filling;
        DataGridView hooked;

        class Group
        {
            public object Key;
            public string Text;
            public bool Expanded;
            public readonly List<int> Rows = new List<int>();
        }

        public GridOptionsCustomization OptionsCustomization { get; } = new GridOptionsCustomization();
        public GridOptionsMenu OptionsMenu { get; } = new GridOptionsMenu();
        public GridOptionsView OptionsView { get; } = new GridOptionsView();

        public override object DataSource
        {
            get { return dataView; }
        }

        public override int FocusedRowHandle
        {
            get { return focused; }
        }

        public override DataRow GetDataRow(int rowHandle)
        {
            return rowHandle >= 0 && rowHandle < rows.Count ? rows[rowHandle] : null;
        }

        public override int[] GetSelectedRows()
        {
            return focused >= 0 ? new[] { focused } : new int[0];
        }

        public override void RefreshData()
        {
            if (GridControl == null || GridControl.MainView != this)
                return;
            DataGridView grid = GridControl.Grid;
            Hook(grid);
            DataRow focusedRow = GetDataRow(focused);
            Group g = GroupOf(focused);
            object focusedGroup = g != null ? g.Key : null;
            object src = GridControl.DataSource;
            dataView = src is DataTable ? ((DataTable)src).DefaultView : src as DataView;
            BuildRows();

            filling = true;
            try
            {
                List<GridColumn> visible = VisibleColumns();
                grid.Columns.Clear();
                foreach (GridColumn column in visible)
                {
                    var c = new DataGridViewTextBoxColumn();
                    c.HeaderText = column.Caption;
                    c.Name = column.Name;
                    c.SortMode = DataGridViewColumnSortMode.NotSortable;
                    c.Resizable = OptionsCustomization.AllowColumnResizing ? DataGridViewTriState.True : DataGridViewTriState.False;
                    c.Tag = column;
                    grid.Columns.Add(c);
                }
                grid.ColumnHeadersVisible = OptionsView.ShowColumnHeaders;
                grid.RowHeadersVisible = OptionsView.ShowIndicator;
                grid.Rows.Clear();
                foreach (int handle in shown)
                {
                    object[] cells = handle < 0 ? new object[visible.Count] : visible.Select(c => (object)DisplayText(handle, c)).ToArray();
                    grid.Rows.Add(cells);
                }
            }
            finally
            {
                filling = false;
            }

            // keep the focus on the same row where it is still shown
            int index = -1;
            for (int i = 0; i < shown.Count && index < 0; i++)
            {
                int h = shown[i];
                if (h >= 0 ? rows[h] == focusedRow : focusedRow == null && Equals(groups[-h - 1].Key, focusedGroup))
                    index = i;
            }
            if (index < 0 && shown.Count > 0)
                index = 0;
            if (index >= 0 && grid.Columns.Count > 0)
            {
                filling = true;
                grid.CurrentCell = grid.Rows[index].Cells[0];
                filling = false;
            }
            int previous = focused;
            focused = index >= 0 ? shown[index] : NoRow;
            if (focused != previous || GetDataRow(focused) != focusedRow)
                OnFocusedRowChanged();
        }

        void BuildRows()
        {
            rows.Clear();
            if (dataView != null)
                foreach (DataRowView v in dataView)
                    rows.Add(v.Row);
            shown.Clear();
            shown.AddRange(Enumerable.Range(0, rows.Count));
        }

        List<GridColumn> VisibleColumns()
        {
            return Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex).ToList();
        }

        Group GroupOf(int handle)
        {
            return handle < 0 && handle >= -groups.Count ? groups[-handle - 1] : null;
        }

        static object GetValue(DataRow row, GridColumn column)
        {
            return row != null && column.FieldName != null && row.Table.Columns.Contains(column.FieldName) ? row[column.FieldName] : null;
        }

        string DisplayText(int handle, GridColumn column)
        {
            object value = GetValue(rows[handle], column);
            return value == null ? string.Empty : value.ToString();
        }

        void Hook(DataGridView grid)
        {
            if (hooked == grid)
                return;
            hooked = grid;
            grid.CurrentCellChanged += Grid_CurrentCellChanged;
        }

        void Grid_CurrentCellChanged(object sender, EventArgs e)
        {
            DataGridView grid = (DataGridView)sender;
            if (filling || GridControl == null || GridControl.MainView != this || grid.CurrentCell == null)
                return;
            int handle = shown[grid.CurrentCell.RowIndex];
            if (handle == focused)
                return;
            focused = handle;
            OnFocusedRowChanged();
        }
    }

    public class GridOptionsCustomization
    {
        public bool AllowColumnMoving { get; set; } = true;
        public bool AllowColumnResizing { get; set; } = true;
        public bool AllowFilter { get; set; } = true;
        public bool AllowGroup { get; set; } = true;
        public bool AllowSort { get; set; } = true;
    }

    public class GridOptionsMenu
    {
        public bool EnableColumnMenu { get; set; } = true;
        public bool EnableFooterMenu { get; set; } = true;
        public bool EnableGroupPanelMenu { get; set; } = true;
    }

    public class GridOptionsView
    {
        public bool ShowColumnHeaders { get; set; } = true;
        public bool ShowGroupPanel { get; set; } = true;
        public bool ShowIndicator { get; set; } = true;
    }
}
