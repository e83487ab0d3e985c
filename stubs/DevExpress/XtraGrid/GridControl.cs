// Stand-in for DevExpress.XtraGrid.GridControl: a WinForms control that shows its MainView in a
// DataGridView over the bound DataTable or DataView.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;

namespace DevExpress.XtraGrid
{
    public class GridControl : Control, ISupportInitialize
    {
        object dataSource;
        BaseView mainView;
        internal readonly DataGridView Grid = new DataGridView();

        public GridControl()
        {
            Grid.Dock = DockStyle.Fill;
            Grid.ReadOnly = true; // cells are edited through the view's own editors
            Grid.AllowUserToAddRows = false;
            Grid.AllowUserToDeleteRows = false;
            Grid.AllowUserToResizeRows = false;
            Grid.MultiSelect = false;
            Grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            Grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            Grid.BackgroundColor = SystemColors.Window;
            Grid.Click += (s, e) => OnClick(e);
            Controls.Add(Grid);
        }

        public object DataSource
        {
            get { return dataSource; }
            set { dataSource = value; RefreshDataSource(); }
        }

        public BaseView MainView
        {
            get { return mainView; }
            set
            {
                mainView = value;
                if (value != null)
                    value.GridControl = this;
                RefreshDataSource();
            }
        }

        public BaseView FocusedView
        {
            get { return mainView; }
        }

        public List<BaseView> ViewCollection { get; } = new List<BaseView>();
        public List<RepositoryItem> RepositoryItems { get; } = new List<RepositoryItem>();

        public void RefreshDataSource()
        {
            if (mainView != null)
                mainView.RefreshData();
        }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
            RefreshDataSource();
        }
    }

    public class GridSummaryItem
    {
    }

    public class GridGroupSummaryItem : GridSummaryItem
    {
        /// <summary>
        /// Every argument is ignored in this stub, so no group summary is ever shown; DevExpress
        /// keeps the type, field, column and format and shows the summary in group rows.
        /// </summary>
        public GridGroupSummaryItem(SummaryItemType summaryType, string fieldName, GridColumn showInColumn, string displayFormat)
        {
        }
    }

    public class GridColumnSortInfo
    {
        /// <summary>
        /// sortOrder is dropped here; DevExpress keeps it as SortOrder and sorts in that direction.
        /// </summary>
        public GridColumnSortInfo(GridColumn column, ColumnSortOrder sortOrder)
        {
            Column = column;
        }

        /// <summary>Rows are sorted ascending on this column; the only order the forms ask for.</summary>
        public GridColumn Column { get; }
    }
}
