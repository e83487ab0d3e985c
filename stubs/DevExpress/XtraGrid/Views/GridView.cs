// Stand-in for DevExpress.XtraGrid.Views.Grid.GridView: shows the grid control's DataTable or DataView
// in its DataGridView, sorted, filtered and grouped as set, maps row handles to the DataView's rows and
// edits a cell through the repository item that the column or the CustomRowCellEdit event chooses.
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;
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
        List<GridColumn> visible = new List<GridColumn>();        // DataGridView column -> column
        int focused = NoRow;
        bool filling;
        int updating;
        DataGridView hooked;
        BaseEdit editor;
        DataRow editRow;
        GridColumn editColumn;

        class Group
        {
            public object Key;
            public string Text;
            public bool Expanded;
        }

        public int GroupCount { get; set; }
        public string GroupFormat { get; set; }
        /// <summary>
        /// Items added here are never read, so group rows show no summary; DevExpress shows the
        /// listed summaries in each group row.
        /// </summary>
        public List<GridSummaryItem> GroupSummary { get; } = new List<GridSummaryItem>();
        public List<GridColumnSortInfo> SortInfo { get; } = new List<GridColumnSortInfo>();
        public GridOptionsBehavior OptionsBehavior { get; } = new GridOptionsBehavior();
        public GridOptionsCustomization OptionsCustomization { get; } = new GridOptionsCustomization();
        public GridOptionsDetail OptionsDetail { get; } = new GridOptionsDetail();
        public GridOptionsFilter OptionsFilter { get; } = new GridOptionsFilter();
        public GridOptionsMenu OptionsMenu { get; } = new GridOptionsMenu();
        public GridOptionsView OptionsView { get; } = new GridOptionsView();

        public event CustomRowCellEditEventHandler CustomRowCellEdit;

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

        public DataRow GetFocusedDataRow()
        {
            return GetDataRow(focused);
        }

        public override int[] GetSelectedRows()
        {
            return focused >= 0 ? new[] { focused } : new int[0];
        }

        public void SetRowCellValue(int rowHandle, GridColumn column, object value)
        {
            DataRow row = GetDataRow(rowHandle);
            if (row == null || !row.Table.Columns.Contains(column.FieldName))
                return;
            row[column.FieldName] = value ?? DBNull.Value;
            if (editor != null && editRow == row && editColumn == column)
                editor.ShowValue(value);
            ShowRow(row);
        }

        public void ExpandAllGroups()
        {
            groups.ForEach(g => g.Expanded = true);
            RefreshData();
        }

        public void SetRowExpanded(int rowHandle, bool expanded)
        {
            Group g = GroupOf(rowHandle);
            if (g == null)
                return;
            g.Expanded = expanded;
            RefreshData();
        }

        public bool Focus()
        {
            return GridControl != null && GridControl.Grid.Focus();
        }

        public void BeginUpdate()
        {
            updating++;
        }

        public void EndUpdate()
        {
            if (updating > 0 && --updating == 0)
                RefreshData();
        }

        public override BaseEdit ActiveEditor
        {
            get { return editor; }
        }

        public override bool PostEditor()
        {
            BaseEdit edit = editor;
            if (edit == null)
                return false;
            object value = edit.EditValue; // typed text is taken first, and its handlers may post or close the editor
            if (edit != editor || !edit.IsModified || editRow.RowState == DataRowState.Detached || !editRow.Table.Columns.Contains(editColumn.FieldName))
                return true;
            value = edit.Properties.Parse(edit, value);
            try
            {
                editRow[editColumn.FieldName] = value ?? DBNull.Value;
            }
            catch (ArgumentException)
            {
                return false; // a value the column can't hold stays in the editor
            }
            edit.IsModified = false;
            ShowRow(editRow);
            return true;
        }

        public override void RefreshData()
        {
            if (GridControl == null || GridControl.MainView != this || updating > 0)
                return;
            DataGridView grid = GridControl.Grid;
            Hook(grid);
            DataRow focusedRow = GetDataRow(focused);
            Group g = GroupOf(focused);
            object focusedGroup = g != null ? g.Key : null;
            object src = GridControl.DataSource;
            DataView view = src is DataTable ? ((DataTable)src).DefaultView : src as DataView;
            if (view != dataView)
            {
                if (dataView != null)
                    dataView.Table.RowChanged -= Table_RowChanged;
                if (view != null)
                    view.Table.RowChanged += Table_RowChanged;
            }
            dataView = view;
            BuildRows();
            if (editor != null && !rows.Contains(editRow))
                CloseEditor();

            filling = true;
            try
            {
                GridColumn groupColumn = GroupColumn;
                List<GridColumn> now = Columns.Where(c => c.Visible && c != groupColumn).OrderBy(c => c.VisibleIndex).ToList();
                int top = Math.Max(grid.FirstDisplayedScrollingRowIndex, 0);
                grid.Rows.Clear();
                if (!now.SequenceEqual(visible) || grid.Columns.Count != now.Count)
                {
                    visible = now;
                    grid.Columns.Clear();
                    foreach (GridColumn column in visible)
                    {
                        DataGridViewTextBoxColumn c = new DataGridViewTextBoxColumn();
                        c.HeaderText = column.Caption;
                        // Header clicks never sort here, whatever OptionsCustomization.AllowSort
                        // says; DevExpress sorts by a column when its header is clicked and
                        // sorting is allowed.
                        c.SortMode = DataGridViewColumnSortMode.NotSortable;
                        c.Resizable = OptionsCustomization.AllowColumnResizing ? DataGridViewTriState.True : DataGridViewTriState.False;
                        grid.Columns.Add(c);
                    }
                }
                grid.ColumnHeadersVisible = OptionsView.ShowColumnHeaders;
                grid.RowHeadersVisible = OptionsView.ShowIndicator;
                foreach (int handle in shown)
                    grid.Rows.Add(handle < 0 ? new object[visible.Count] : visible.Select(c => (object)DisplayText(handle, c)).ToArray());
                if (top > 0 && top < grid.Rows.Count)
                    grid.FirstDisplayedScrollingRowIndex = top;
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
            PlaceEditor();
            if (focused != previous || GetDataRow(focused) != focusedRow)
            {
                CloseEditor();
                OnFocusedRowChanged();
            }
        }

        GridColumn GroupColumn
        {
            // Only SortInfo[0] groups here, so a GroupCount above 1 still gives a single level of
            // groups; DevExpress groups by as many leading SortInfo columns as GroupCount names
            // and nests those levels.
            get { return GroupCount > 0 && SortInfo.Count > 0 ? SortInfo[0].Column : null; }
        }

        void BuildRows()
        {
            rows.Clear();
            if (dataView != null)
            {
                IEnumerable<DataRow> all = dataView.Cast<DataRowView>().Select(v => v.Row);
                foreach (ColumnFilterInfo f in ActiveFilter.Filters)
                {
                    // Filter strings are run as DataTable.Select expressions here; DevExpress
                    // reads them in its own criteria language, whose syntax differs in places such
                    // as functions and operators.
                    HashSet<DataRow> fits = new HashSet<DataRow>(dataView.Table.Select(f.FilterString));
                    all = all.Where(fits.Contains);
                }
                IOrderedEnumerable<DataRow> sorted = null;
                foreach (GridColumnSortInfo s in SortInfo)
                {
                    GridColumn column = s.Column;
                    sorted = sorted == null ? all.OrderBy(r => GetValue(r, column), ValueComparer.Instance)
                        : sorted.ThenBy(r => GetValue(r, column), ValueComparer.Instance);
                }
                rows.AddRange(sorted ?? all);
            }

            shown.Clear();
            GridColumn groupColumn = GroupColumn;
            if (groupColumn == null)
            {
                groups.Clear();
                shown.AddRange(Enumerable.Range(0, rows.Count));
                return;
            }
            HashSet<string> expanded = new HashSet<string>(groups.Where(x => x.Expanded).Select(x => x.Text));
            groups.Clear();
            for (int h = 0; h < rows.Count; h++)
            {
                object key = GetValue(rows[h], groupColumn);
                if (groups.Count == 0 || ValueComparer.Instance.Compare(groups[groups.Count - 1].Key, key) != 0)
                {
                    Group g = new Group();
                    g.Key = key;
                    // The third format argument, which DevExpress fills with the group summary
                    // text, is always empty here.
                    g.Text = string.Format(GroupFormat ?? "{0}: {1}", groupColumn.Caption, Convert.ToString(key), string.Empty);
                    g.Expanded = expanded.Contains(g.Text);
                    groups.Add(g);
                    shown.Add(-groups.Count);
                }
                if (groups[groups.Count - 1].Expanded)
                    shown.Add(h);
            }
        }

        class ValueComparer : IComparer<object>
        {
            public static readonly ValueComparer Instance = new ValueComparer();

            public int Compare(object a, object b)
            {
                bool noA = a == null || a is DBNull, noB = b == null || b is DBNull;
                if (noA || noB)
                    return noA == noB ? 0 : noA ? -1 : 1;
                if (a.GetType() == b.GetType() && a is IComparable)
                    return ((IComparable)a).CompareTo(b);
                return string.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCulture);
            }
        }

        Group GroupOf(int handle)
        {
            return handle < 0 && handle >= -groups.Count ? groups[-handle - 1] : null;
        }

        static object GetValue(DataRow row, GridColumn column)
        {
            return row != null && column.FieldName != null && row.Table.Columns.Contains(column.FieldName) ? row[column.FieldName] : null;
        }

        /// <summary>The repository item for a cell: the column's, unless CustomRowCellEdit picks another.</summary>
        RepositoryItem ItemFor(int handle, GridColumn column)
        {
            CustomRowCellEditEventArgs e = new CustomRowCellEditEventArgs(handle, column, column.ColumnEdit);
            if (CustomRowCellEdit != null)
                CustomRowCellEdit(this, e);
            return e.RepositoryItem;
        }

        string DisplayText(int handle, GridColumn column)
        {
            object value = GetValue(rows[handle], column);
            RepositoryItem item = ItemFor(handle, column);
            return item != null ? item.GetDisplayText(value) : column.DisplayFormat.Format(value);
        }

        void ShowRow(DataRow row)
        {
            if (GridControl == null || GridControl.MainView != this)
                return;
            int h = rows.IndexOf(row), index = shown.IndexOf(h);
            if (h < 0 || index < 0)
                return;
            for (int c = 0; c < visible.Count; c++)
                GridControl.Grid.Rows[index].Cells[c].Value = DisplayText(h, visible[c]);
        }

        /// <summary>A value changed in the data source shows in its row, as the bound grid shows it.</summary>
        void Table_RowChanged(object sender, DataRowChangeEventArgs e)
        {
            if (e.Action == DataRowAction.Change && !filling)
                ShowRow(e.Row);
        }

        void Hook(DataGridView grid)
        {
            if (hooked == grid)
                return;
            hooked = grid;
            grid.CurrentCellChanged += Grid_CurrentCellChanged;
            grid.CellClick += Grid_CellClick;
            grid.CellPainting += Grid_CellPainting;
            grid.Scroll += (s, e) => PlaceEditor();
            grid.ColumnWidthChanged += (s, e) => PlaceEditor();
            grid.SizeChanged += (s, e) => PlaceEditor();
        }

        bool Mine(DataGridView grid)
        {
            return !filling && GridControl != null && GridControl.MainView == this && GridControl.Grid == grid;
        }

        void Grid_CurrentCellChanged(object sender, EventArgs e)
        {
            DataGridView grid = (DataGridView)sender;
            if (!Mine(grid) || grid.CurrentCell == null)
                return;
            int handle = shown[grid.CurrentCell.RowIndex];
            if (handle == focused)
                return;
            CloseEditor();
            focused = handle;
            OnFocusedRowChanged();
        }

        void Grid_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            if (!Mine((DataGridView)sender) || e.RowIndex < 0 || e.ColumnIndex < 0)
                return;
            int handle = shown[e.RowIndex];
            Group g = GroupOf(handle);
            if (g != null)
                SetRowExpanded(handle, !g.Expanded);
            else
                ShowEditor(handle, visible[e.ColumnIndex]);
        }

        /// <summary>A group row shows its caption, and whether it is open, across all its cells.</summary>
        void Grid_CellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            DataGridView grid = (DataGridView)sender;
            if (!Mine(grid) || e.RowIndex < 0 || e.RowIndex >= shown.Count || e.ColumnIndex < 0)
                return;
            Group g = GroupOf(shown[e.RowIndex]);
            if (g == null)
                return;
            Rectangle cell = e.CellBounds;
            int left = cell.X - grid.Columns.Cast<DataGridViewColumn>().Take(e.ColumnIndex).Sum(c => c.Width);
            Rectangle row = new Rectangle(left, cell.Y, grid.Columns.GetColumnsWidth(DataGridViewElementStates.Visible), cell.Height - 1);
            e.Graphics.SetClip(cell);
            e.Graphics.FillRectangle(SystemBrushes.Control, cell.X, cell.Y, cell.Width, cell.Height - 1);
            e.Graphics.DrawLine(SystemPens.ControlDark, cell.X, cell.Bottom - 1, cell.Right, cell.Bottom - 1);
            using (Font bold = new Font(grid.Font, FontStyle.Bold))
            using (StringFormat format = new StringFormat(StringFormatFlags.NoWrap))
            {
                format.LineAlignment = StringAlignment.Center;
                e.Graphics.DrawString((g.Expanded ? "[-] " : "[+] ") + g.Text, bold, SystemBrushes.ControlText, row, format);
            }
            e.Graphics.ResetClip();
            e.Handled = true;
        }

        void ShowEditor(int handle, GridColumn column)
        {
            if (editor != null && editRow == rows[handle] && editColumn == column)
                return;
            CloseEditor();
            if (!OptionsBehavior.Editable || !column.OptionsColumn.AllowEdit)
                return;
            RepositoryItem item = ItemFor(handle, column) ?? new RepositoryItemTextEdit();
            editRow = rows[handle];
            editColumn = column;
            editor = item.CreateEditor(column.OptionsColumn.ReadOnly);
            editor.ShowValue(GetValue(editRow, column));
            GridControl.Grid.Controls.Add(editor);
            PlaceEditor();
            GridControl.BeginInvoke((Action)(() => { if (editor != null) editor.FocusBox(); })); // after the click is done with the grid
        }

        void PlaceEditor()
        {
            if (editor == null || filling)
                return;
            DataGridView grid = GridControl.Grid;
            int index = shown.IndexOf(rows.IndexOf(editRow)), column = visible.IndexOf(editColumn);
            Rectangle r = index >= 0 && index < grid.Rows.Count && column >= 0 && column < grid.Columns.Count
                ? grid.GetCellDisplayRectangle(column, index, false) : Rectangle.Empty;
            editor.Bounds = r;
            editor.Visible = r.Height > 0;
        }

        void CloseEditor()
        {
            if (editor == null)
                return;
            PostEditor();
            BaseEdit closing = editor;
            if (closing == null)
                return;
            editor = null;
            editRow = null;
            editColumn = null;
            closing.Parent.Controls.Remove(closing);
            closing.Dispose();
        }
    }

    public class CustomRowCellEditEventArgs : EventArgs
    {
        public CustomRowCellEditEventArgs(int rowHandle, GridColumn column, RepositoryItem repositoryItem)
        {
            RowHandle = rowHandle;
            Column = column;
            RepositoryItem = repositoryItem;
        }

        public int RowHandle { get; }
        public GridColumn Column { get; }
        public RepositoryItem RepositoryItem { get; set; }
    }

    public delegate void CustomRowCellEditEventHandler(object sender, CustomRowCellEditEventArgs e);

    public class GridOptionsBehavior
    {
        public bool Editable { get; set; } = true;
    }

    public class GridOptionsCustomization
    {
        public bool AllowColumnMoving { get; set; } = true;
        public bool AllowColumnResizing { get; set; } = true;
        public bool AllowFilter { get; set; } = true;
        public bool AllowGroup { get; set; } = true;
        public bool AllowSort { get; set; } = true;
    }

    public class GridOptionsDetail
    {
        public bool EnableDetailToolTip { get; set; }
    }

    public class GridOptionsFilter
    {
        public bool AllowFilterEditor { get; set; } = true;
    }

    /// <summary>
    /// None of these menu options is read in this stub, so no column, footer or group panel menu
    /// ever opens; DevExpress shows these menus on right-click when they are enabled.
    /// </summary>
    public class GridOptionsMenu
    {
        public bool EnableColumnMenu { get; set; } = true;
        public bool EnableFooterMenu { get; set; } = true;
        public bool EnableGroupPanelMenu { get; set; } = true;
    }

    public class GridOptionsView
    {
        public bool ShowColumnHeaders { get; set; } = true;
        /// <summary>
        /// ShowGroupPanel is never read here, so no group panel appears; DevExpress shows that
        /// panel above the column headers when it is true.
        /// </summary>
        public bool ShowGroupPanel { get; set; } = true;
        public bool ShowIndicator { get; set; } = true;
    }
}
