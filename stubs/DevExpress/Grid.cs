// Stand-in for the DevExpress WinForms controls, built on Windows Forms: the grid is a
// read-only DataGridView showing a DataTable; its GridView is an adapter over it, with
// row handles as row indexes.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;

namespace DevExpress.XtraGrid
{
    public enum FormatConditionEnum { None, Equal, NotEqual, Between, NotBetween, Less, Greater, GreaterOrEqual, LessOrEqual, Expression }

    public class GridControl : DataGridView, ISupportInitialize
    {
        BaseView mainView;
        public GridControl()
        {
            ReadOnly = true;
            AllowUserToAddRows = false;
            AllowUserToDeleteRows = false;
            AllowUserToResizeRows = false;
            RowHeadersVisible = false;
            MultiSelect = false;
            SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            BackgroundColor = SystemColors.Window;
        }
        public XtraBars.BarManager MenuManager { get; set; }
        public List<BaseView> ViewCollection { get; } = new List<BaseView>();
        public BaseView MainView
        {
            get { return mainView; }
            set { mainView = value; if (value != null) value.GridControl = this; }
        }

        /// <summary>
        /// The button is always reported as Left, whatever was pressed, whereas DevExpress passes
        /// the actual mouse button in the DXMouseEventArgs of grid clicks.
        /// </summary>
        internal DXMouseEventArgs MouseArgs(int clicks)
        {
            var p = PointToClient(MousePosition);
            return new DXMouseEventArgs(MouseButtons.Left, clicks, p.X, p.Y, 0);
        }
        protected override void OnClick(EventArgs e) { base.OnClick(e as DXMouseEventArgs ?? MouseArgs(1)); }
        protected override void OnDoubleClick(EventArgs e) { base.OnDoubleClick(e as DXMouseEventArgs ?? MouseArgs(2)); }
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraGrid.Columns
{
    /// <summary>A column of the grid, by its DataGridViewColumn.</summary>
    public class GridColumn
    {
        readonly DataGridView grid;
        internal GridColumn(DataGridView grid, DataGridViewColumn column) { this.grid = grid; Column = column; }
        internal DataGridViewColumn Column { get; }
        public string FieldName => Column.DataPropertyName;
        public ColumnSortOrder SortOrder
        {
            get
            {
                if (!(grid.DataSource is DataTable t) || string.IsNullOrEmpty(t.DefaultView.Sort)) return ColumnSortOrder.None;
                string s = t.DefaultView.Sort;
                if (!s.StartsWith("[" + FieldName + "]")) return ColumnSortOrder.None;
                return s.EndsWith("DESC") ? ColumnSortOrder.Descending : ColumnSortOrder.Ascending;
            }
            set
            {
                if (grid.DataSource is DataTable t)
                    t.DefaultView.Sort = value == ColumnSortOrder.None ? "" : "[" + FieldName + "]" + (value == ColumnSortOrder.Descending ? " DESC" : " ASC");
            }
        }
    }
}

namespace DevExpress.XtraGrid.Views.Base
{
    public enum ScrollVisibility { Auto, Always, Never }

    public class FocusedRowChangedEventArgs : EventArgs
    {
        public FocusedRowChangedEventArgs(int prevFocusedRowHandle, int focusedRowHandle) { PrevFocusedRowHandle = prevFocusedRowHandle; FocusedRowHandle = focusedRowHandle; }
        public int PrevFocusedRowHandle { get; }
        public int FocusedRowHandle { get; }
    }
    public delegate void FocusedRowChangedEventHandler(object sender, FocusedRowChangedEventArgs e);

    public abstract class BaseView : Component, ISupportInitialize
    {
        public string Name { get; set; }
        public abstract GridControl GridControl { get; set; }
        public void BeginInit() { }
        public virtual void EndInit() { }
    }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    public enum GroupFooterShowMode { Hidden, VisibleIfExpanded, VisibleAlways }

    public class RowCellStyleEventArgs : EventArgs
    {
        public RowCellStyleEventArgs(int rowHandle, GridColumn column, AppearanceObject appearance) { RowHandle = rowHandle; Column = column; Appearance = appearance; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public AppearanceObject Appearance { get; }
    }
    public delegate void RowCellStyleEventHandler(object sender, RowCellStyleEventArgs e);

    public class PopupMenuShowingEventArgs : EventArgs
    {
        public PopupMenuShowingEventArgs(GridHitInfo hitInfo) { HitInfo = hitInfo; }
        public GridHitInfo HitInfo { get; }
        /// <summary>
        /// Allow is never read, and this stub shows no menu of its own, whereas DevExpress shows
        /// its built-in grid menus on right-click while Allow stays true.
        /// </summary>
        public bool Allow { get; set; } = true;
    }
    public delegate void PopupMenuShowingEventHandler(object sender, PopupMenuShowingEventArgs e);

    public class GridViewAppearances { public AppearanceObject FocusedCell { get; } = new AppearanceObject(); }
    /// <summary>
    /// Editable is never read: the stub grid stays read-only even when this is true, whereas
    /// DevExpress lets cells be edited by default.
    /// </summary>
    public class GridOptionsBehavior { public bool Editable { get; set; } = true; }
    public class GridOptionsCustomization
    {
        public bool AllowColumnMoving { get; set; } = true;
        public bool AllowFilter { get; set; } = true;
        public bool AllowGroup { get; set; } = true;
        public bool AllowQuickHideColumns { get; set; } = true;
        public bool AllowSort { get; set; } = true;
    }
    public class GridOptionsFilter
    {
        public bool AllowColumnMRUFilterList { get; set; } = true;
        public bool AllowFilterEditor { get; set; } = true;
        public bool AllowMRUFilterList { get; set; } = true;
    }
    public class GridOptionsSelection
    {
        public bool EnableAppearanceFocusedCell { get; set; } = true;
        public bool EnableAppearanceFocusedRow { get; set; } = true;
        public bool EnableAppearanceHideSelection { get; set; } = true;
        public bool UseIndicatorForSelection { get; set; } = true;
    }
    /// <summary>
    /// Only ShowIndicator and ColumnAutoWidth are read, in GridView.EndInit; the group panel, group
    /// buttons and group footers that DevExpress can show never appear here.
    /// </summary>
    public class GridOptionsView
    {
        public bool ColumnAutoWidth { get; set; } = true;
        public GroupFooterShowMode GroupFooterShowMode { get; set; }
        public bool ShowGroupExpandCollapseButtons { get; set; } = true;
        public bool ShowGroupPanel { get; set; } = true;
        public bool ShowIndicator { get; set; } = true;
    }

    public class GridColumnCollection
    {
        readonly GridView view;
        internal GridColumnCollection(GridView view) { this.view = view; }
        DataGridView Grid => view.GridControl;
        /// <summary>
        /// Each lookup wraps the column in a new GridColumn, so two lookups of one column give
        /// different objects, while DevExpress returns the same column object each time.
        /// </summary>
        public GridColumn this[int index] => Grid != null && index >= 0 && index < Grid.Columns.Count ? new GridColumn(Grid, Grid.Columns[index]) : null;
        public GridColumn this[string fieldName]
        {
            get
            {
                var c = Grid?.Columns.Cast<DataGridViewColumn>().FirstOrDefault(x => x.DataPropertyName == fieldName || x.Name == fieldName);
                return c == null ? null : new GridColumn(Grid, c);
            }
        }
    }

    /// <summary>The view of a GridControl: focus, selection, hit tests and events in the
    /// grid's terms.</summary>
    public class GridView : BaseView
    {
        public const int InvalidRowHandle = int.MinValue;
        GridControl grid;
        int focused = InvalidRowHandle, top;

        public GridView() { Columns = new GridColumnCollection(this); }
        public GridViewAppearances Appearance { get; } = new GridViewAppearances();
        public GridOptionsBehavior OptionsBehavior { get; } = new GridOptionsBehavior();
        public GridOptionsCustomization OptionsCustomization { get; } = new GridOptionsCustomization();
        public GridOptionsFilter OptionsFilter { get; } = new GridOptionsFilter();
        public GridOptionsSelection OptionsSelection { get; } = new GridOptionsSelection();
        public GridOptionsView OptionsView { get; } = new GridOptionsView();
        public bool ActiveFilterEnabled { get; set; } = true;
        public ScrollVisibility VertScrollVisibility { get; set; }
        public GridColumnCollection Columns { get; }

        public event EventHandler Click;
        public event EventHandler DoubleClick;
        public event KeyEventHandler KeyUp;
        public event EventHandler TopRowChanged;
        public event FocusedRowChangedEventHandler FocusedRowChanged;
        public event RowCellStyleEventHandler RowCellStyle;
        public event PopupMenuShowingEventHandler PopupMenuShowing;

        public override GridControl GridControl
        {
            get { return grid; }
            set
            {
                if (grid == value || value == null) return;
                grid = value;
                grid.Click += (s, e) => Click?.Invoke(this, e);
                grid.DoubleClick += (s, e) => DoubleClick?.Invoke(this, e);
                grid.KeyUp += (s, e) => KeyUp?.Invoke(this, e);
                grid.CurrentCellChanged += (s, e) => CheckFocus();
                grid.DataBindingComplete += (s, e) => CheckFocus();
                grid.Scroll += (s, e) =>
                {
                    if (e.ScrollOrientation != ScrollOrientation.VerticalScroll || TopRowIndex == top) return;
                    top = TopRowIndex;
                    TopRowChanged?.Invoke(this, EventArgs.Empty);
                };
                grid.CellFormatting += OnCellFormatting;
                grid.ColumnAdded += (s, e) => { if (!OptionsCustomization.AllowSort) e.Column.SortMode = DataGridViewColumnSortMode.NotSortable; };
                grid.MouseUp += (s, e) =>
                {
                    if (e.Button != MouseButtons.Right) return;
                    PopupMenuShowing?.Invoke(this, new PopupMenuShowingEventArgs(CalcHitInfo(e.Location)));
                };
            }
        }

        /// <summary>
        /// Options are copied to the grid only here, so changing them after EndInit has no effect
        /// in this stub, whereas DevExpress applies option changes to the view as they are set.
        /// </summary>
        public override void EndInit()
        {
            if (grid == null) return;
            grid.RowHeadersVisible = OptionsView.ShowIndicator;
            grid.AllowUserToOrderColumns = OptionsCustomization.AllowColumnMoving;
            grid.AutoSizeColumnsMode = OptionsView.ColumnAutoWidth ? DataGridViewAutoSizeColumnsMode.Fill : DataGridViewAutoSizeColumnsMode.AllCells;
            if (VertScrollVisibility == ScrollVisibility.Never) grid.ScrollBars = ScrollBars.Horizontal;
            var f = Appearance.FocusedCell;
            if (f.Options.UseBackColor) grid.DefaultCellStyle.SelectionBackColor = f.BackColor;
            if (f.Options.UseForeColor) grid.DefaultCellStyle.SelectionForeColor = f.ForeColor;
        }

        void CheckFocus()
        {
            int now = grid.CurrentRow?.Index ?? InvalidRowHandle;
            if (now == focused) return;
            int before = focused;
            focused = now;
            FocusedRowChanged?.Invoke(this, new FocusedRowChangedEventArgs(before, now));
        }

        void OnCellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (RowCellStyle == null || e.RowIndex < 0 || e.ColumnIndex < 0) return;
            var a = new AppearanceObject();
            RowCellStyle(this, new RowCellStyleEventArgs(e.RowIndex, new GridColumn(grid, grid.Columns[e.ColumnIndex]), a));
            if (a.Options.UseBackColor) e.CellStyle.BackColor = a.BackColor;
            if (a.Options.UseForeColor) e.CellStyle.ForeColor = a.ForeColor;
            if (a.Options.UseFont) e.CellStyle.Font = a.Font;
        }

        bool Valid(int rowHandle) => grid != null && rowHandle >= 0 && rowHandle < grid.Rows.Count;

        public int RowCount => grid?.Rows.Count ?? 0;

        public int FocusedRowHandle
        {
            get { return grid?.CurrentRow?.Index ?? InvalidRowHandle; }
            set
            {
                if (!Valid(value)) return;
                var cell = grid.Rows[value].Cells.Cast<DataGridViewCell>().FirstOrDefault(c => c.Visible);
                if (cell != null) grid.CurrentCell = cell;
                grid.Rows[value].Selected = true;
            }
        }

        public int TopRowIndex
        {
            get { return grid == null ? 0 : Math.Max(0, grid.FirstDisplayedScrollingRowIndex); }
            set { if (Valid(value)) grid.FirstDisplayedScrollingRowIndex = value; }
        }

        public int[] GetSelectedRows()
        {
            if (grid == null) return new int[0];
            return grid.SelectedRows.Cast<DataGridViewRow>().Select(r => r.Index).OrderBy(i => i).ToArray();
        }

        public object GetRow(int rowHandle) => Valid(rowHandle) ? grid.Rows[rowHandle].DataBoundItem : null;

        public DataRow GetFocusedDataRow() => (GetRow(FocusedRowHandle) as DataRowView)?.Row;

        public object GetRowCellValue(int rowHandle, string fieldName)
        {
            var c = Columns[fieldName];
            return c != null && Valid(rowHandle) ? grid.Rows[rowHandle].Cells[c.Column.Index].Value : null;
        }

        public string GetRowCellDisplayText(int rowHandle, GridColumn column)
        {
            if (column == null || !Valid(rowHandle)) return "";
            var v = grid.Rows[rowHandle].Cells[column.Column.Index].Value;
            // The raw value goes through Convert.ToString and any display format is ignored, where
            // DevExpress returns the text as the column formats it for display.
            return v == null || v is DBNull ? "" : Convert.ToString(v);
        }

        public GridHitInfo CalcHitInfo(Point pt)
        {
            var h = grid?.HitTest(pt.X, pt.Y);
            var t = h?.Type ?? DataGridViewHitTestType.None;
            return new GridHitInfo
            {
                InRow = (t == DataGridViewHitTestType.Cell || t == DataGridViewHitTestType.RowHeader) && h.RowIndex >= 0,
                InColumnPanel = t == DataGridViewHitTestType.ColumnHeader || t == DataGridViewHitTestType.TopLeftHeader,
                RowHandle = h != null && h.RowIndex >= 0 ? h.RowIndex : InvalidRowHandle
            };
        }
    }
}

namespace DevExpress.XtraGrid.Views.Grid.ViewInfo
{
    public class GridHitInfo
    {
        public bool InRow { get; internal set; }
        public bool InColumnPanel { get; internal set; }
        public int RowHandle { get; internal set; }
    }
}

namespace DevExpress.XtraGrid.Views.BandedGrid
{
    public class AdvBandedGridView : GridView { }
}
