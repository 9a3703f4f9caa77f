// Stand-in for the DevExpress WinForms controls, built on Windows Forms: the TreeList is a
// TreeView (with a column header and drawn columns when more than one column shows) over a
// tree of TreeListNodes that hold one value per column.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Xml;
using DevExpress.Utils;
using DevExpress.XtraTreeList.Columns;
using DevExpress.XtraTreeList.Nodes;
using DevExpress.XtraTreeList.Nodes.Operations;
using DevExpress.XtraTreeList.StyleFormatConditions;

namespace DevExpress.XtraTreeList.Data
{
    public enum UnboundColumnType { Bound, Integer, Decimal, DateTime, String, Boolean, Object }
}

namespace DevExpress.XtraTreeList.Columns
{
    public class TreeListColumnOptions
    {
        public bool AllowMove { get; set; } = true;
        public bool AllowMoveToCustomizationForm { get; set; } = true;
        public bool AllowSize { get; set; } = true;
        public bool AllowSort { get; set; } = true;
        public bool FixedWidth { get; set; }
    }
    public class TreeListColumnFilterOptions { public bool AllowFilter { get; set; } = true; }

    public class TreeListColumn : Component
    {
        string caption = "";
        internal TreeList TreeList;
        public string Name { get; set; }
        public string FieldName { get; set; } = "";
        public string Caption { get { return caption; } set { caption = value; TreeList?.ColumnsChanged(); } }
        public int MinWidth { get; set; }
        public bool Visible { get; set; }
        public int VisibleIndex { get; set; } = -1;
        public int Width { get; set; } = 75;
        public Data.UnboundColumnType UnboundType { get; set; }
        public AppearanceObject AppearanceCell { get; } = new AppearanceObject();
        public AppearanceObject AppearanceHeader { get; } = new AppearanceObject();
        public TreeListColumnOptions OptionsColumn { get; } = new TreeListColumnOptions();
        public TreeListColumnFilterOptions OptionsFilter { get; } = new TreeListColumnFilterOptions();
        public int AbsoluteIndex => TreeList?.Columns.IndexOf(this) ?? -1;
    }

    public class TreeListColumnCollection : IEnumerable<TreeListColumn>
    {
        readonly TreeList tree;
        readonly List<TreeListColumn> list = new List<TreeListColumn>();
        internal TreeListColumnCollection(TreeList tree) { this.tree = tree; }
        public int Count => list.Count;
        public TreeListColumn this[int index] => index >= 0 && index < list.Count ? list[index] : null;
        public TreeListColumn this[string fieldName] => list.FirstOrDefault(c => c.FieldName == fieldName);
        public int IndexOf(TreeListColumn c) => list.IndexOf(c);
        public void AddRange(TreeListColumn[] columns)
        {
            foreach (var c in columns) { c.TreeList = tree; list.Add(c); }
            tree.ColumnsChanged();
        }
        public IEnumerator<TreeListColumn> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }
}

namespace DevExpress.XtraTreeList.Nodes
{
    public class TreeListNodes : IEnumerable<TreeListNode>
    {
        internal readonly List<TreeListNode> List = new List<TreeListNode>();
        readonly TreeList tree;
        readonly TreeListNode owner;
        internal TreeListNodes(TreeList tree, TreeListNode owner) { this.tree = tree; this.owner = owner; }
        public int Count => List.Count;
        public TreeListNode this[int index] => List[index];
        public TreeListNode FirstNode => List.FirstOrDefault();
        public TreeListNode LastNode => List.LastOrDefault();
        public TreeListNode Add(object[] nodeData) => tree.AppendNode(nodeData, owner);
        public void Remove(TreeListNode node) => tree.DeleteNode(node);
        public IEnumerator<TreeListNode> GetEnumerator() => List.ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>A row of the tree: one value per column, an Id unique in its tree.</summary>
    public class TreeListNode
    {
        internal object[] Values;
        internal TreeNode View;
        internal bool expanded;
        internal TreeListNode(TreeList tree, TreeListNode parent, int id)
        {
            TreeList = tree; ParentNode = parent; Id = id;
            Values = new object[tree.Columns.Count];
            Nodes = new TreeListNodes(tree, this);
        }
        public TreeList TreeList { get; }
        public TreeListNode ParentNode { get; internal set; }
        public int Id { get; }
        public TreeListNodes Nodes { get; }
        public bool HasChildren => Nodes.Count > 0;
        public TreeListNode FirstNode => Nodes.FirstNode;
        public int Level => ParentNode == null ? 0 : ParentNode.Level + 1;
        public TreeListNode RootNode => ParentNode == null ? this : ParentNode.RootNode;
        public bool Focused => TreeList.FocusedNode == this;
        /// <summary>
        /// In this stub a node is selected exactly when it has the focus: reading Selected gives
        /// Focused, and setting it to false does nothing. DevExpress keeps selection apart from
        /// focus, and its selection can hold several nodes.
        /// </summary>
        public bool Selected { get { return Focused; } set { if (value) TreeList.FocusedNode = this; } }
        public bool Expanded
        {
            get { return expanded; }
            set { expanded = value; if (View != null) { if (value) View.Expand(); else View.Collapse(); } }
        }

        public object GetValue(int columnIndex) => columnIndex >= 0 && columnIndex < Values.Length ? Values[columnIndex] : null;
        public object GetValue(string fieldName) => GetValue(TreeList.Columns[fieldName]?.AbsoluteIndex ?? -1);
        public object GetValue(TreeListColumn column) => GetValue(column?.AbsoluteIndex ?? -1);
        /// <summary>
        /// The value becomes text through Convert.ToString alone, with no display format, so null
        /// gives an empty string. DevExpress formats cell text by the column's display settings.
        /// </summary>
        public string GetDisplayText(int columnIndex) => Convert.ToString(GetValue(columnIndex)) ?? "";

        public void SetValue(int columnIndex, object value)
        {
            if (columnIndex < 0) return;
            if (columnIndex >= Values.Length) Array.Resize(ref Values, columnIndex + 1);
            Values[columnIndex] = value;
            TreeList.UpdateView(this);
        }
        public void SetValue(string fieldName, object value) => SetValue(TreeList.Columns[fieldName]?.AbsoluteIndex ?? -1, value);

        public object this[int columnIndex] { get { return GetValue(columnIndex); } set { SetValue(columnIndex, value); } }
        public object this[string fieldName] { get { return GetValue(fieldName); } set { SetValue(fieldName, value); } }
        public object this[TreeListColumn column] { get { return GetValue(column); } set { SetValue(column?.AbsoluteIndex ?? -1, value); } }
    }
}

namespace DevExpress.XtraTreeList.Nodes.Operations
{
    /// <summary>Work done on every node by TreeList.NodesIterator.</summary>
    public abstract class TreeListOperation
    {
        public abstract void Execute(TreeListNode node);
        public virtual bool NeedsVisitChildren(TreeListNode node) => true;
    }
}

namespace DevExpress.XtraTreeList.StyleFormatConditions
{
    public class StyleFormatCondition
    {
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public bool ApplyToRow { get; set; }
        public TreeListColumn Column { get; set; }
        public XtraGrid.FormatConditionEnum Condition { get; set; }
        public object Value1 { get; set; }

        /// <summary>
        /// This stub evaluates only Equal and NotEqual, and it compares display text with the text
        /// of Value1. Any other condition never matches. DevExpress evaluates the other
        /// FormatConditionEnum conditions too, such as Greater or Between.
        /// </summary>
        internal bool Matches(TreeListNode node)
        {
            if (Column == null) return false;
            bool equal = node.GetDisplayText(Column.AbsoluteIndex) == Convert.ToString(Value1);
            return Condition == XtraGrid.FormatConditionEnum.Equal ? equal : Condition == XtraGrid.FormatConditionEnum.NotEqual && !equal;
        }
    }
}

namespace DevExpress.XtraTreeList
{
    public enum HitInfoType { None, Empty, Cell, Button, Column, ColumnPanel, RowIndicator, Row, StateImage, SelectImage }
    public enum ShowFilterPanelMode { Default, ShowAlways, Never }

    public class TreeListHitInfo
    {
        public HitInfoType HitInfoType { get; internal set; }
        public TreeListNode Node { get; internal set; }
        public Point MousePoint { get; internal set; }
    }

    public class FocusedNodeChangedEventArgs : EventArgs
    {
        public FocusedNodeChangedEventArgs(TreeListNode oldNode, TreeListNode node) { OldNode = oldNode; Node = node; }
        public TreeListNode OldNode { get; }
        public TreeListNode Node { get; }
    }
    public delegate void FocusedNodeChangedEventHandler(object sender, FocusedNodeChangedEventArgs e);

    public class CellValueChangedEventArgs : EventArgs
    {
        public CellValueChangedEventArgs(TreeListColumn column, TreeListNode node, object value) { Column = column; Node = node; Value = value; }
        public TreeListColumn Column { get; }
        public TreeListNode Node { get; }
        public object Value { get; }
    }
    public delegate void CellValueChangedEventHandler(object sender, CellValueChangedEventArgs e);

    public class CalcNodeDragImageIndexEventArgs : EventArgs
    {
        public CalcNodeDragImageIndexEventArgs(TreeListNode node, DragEventArgs dragArgs) { Node = node; DragArgs = dragArgs; }
        public TreeListNode Node { get; }
        public DragEventArgs DragArgs { get; }
        public int ImageIndex { get; set; }
    }
    public delegate void CalcNodeDragImageIndexEventHandler(object sender, CalcNodeDragImageIndexEventArgs e);

    /// <summary>
    /// Of the option classes here, only Editable and ShowColumns are read: Editable turns label
    /// editing on or off, and ShowColumns shows or hides the header. The other options, including
    /// the column options, are only stored and change nothing. In DevExpress they alter the
    /// control's look or behaviour.
    /// </summary>
    public class TreeListOptionsBehavior
    {
        public bool Editable { get; set; } = true;
        public bool EnableFiltering { get; set; }
        public bool ShowEditorOnMouseUp { get; set; }
    }
    public class TreeListOptionsDragAndDrop { public bool CanCloneNodesOnDrop { get; set; } }
    public class TreeListOptionsMenu
    {
        public bool EnableColumnMenu { get; set; } = true;
        public bool EnableFooterMenu { get; set; } = true;
    }
    public class TreeListOptionsSelection
    {
        public bool EnableAppearanceFocusedCell { get; set; } = true;
        public bool UseIndicatorForSelection { get; set; }
    }
    public class TreeListOptionsView
    {
        public bool ShowColumns { get; set; } = true;
        public ShowFilterPanelMode ShowFilterPanelMode { get; set; }
        public bool ShowHorzLines { get; set; } = true;
        public bool ShowIndicator { get; set; } = true;
        public bool ShowVertLines { get; set; } = true;
    }
    public class TreeListAppearances { public AppearanceObject OddRow { get; } = new AppearanceObject(); }
    public class TreeListViewInfo
    {
        readonly TreeView tree;
        internal TreeListViewInfo(TreeView tree) { this.tree = tree; }
        public int RowHeight => tree.ItemHeight;
    }

    public class TreeListNodesIterator
    {
        readonly TreeList tree;
        internal TreeListNodesIterator(TreeList tree) { this.tree = tree; }
        public void DoOperation(TreeListOperation operation) => Visit(tree.Nodes, operation);
        static void Visit(TreeListNodes nodes, TreeListOperation op)
        {
            foreach (var n in nodes)
            {
                op.Execute(n);
                if (op.NeedsVisitChildren(n)) Visit(n.Nodes, op);
            }
        }
    }

    /// <summary>A tree of rows with columns, shown by a TreeView. Mouse, key and drag events of
    /// the TreeView are raised by the TreeList, in its own coordinates.</summary>
    public class TreeList : Panel, ISupportInitialize
    {
        readonly TreeView tree = new TreeView { Dock = DockStyle.Fill, HideSelection = false, BorderStyle = BorderStyle.None };
        readonly Panel header = new Panel { Dock = DockStyle.Top, Height = 20 };
        readonly Dictionary<int, TreeListNode> byId = new Dictionary<int, TreeListNode>();
        ImageCollection images;
        int nextId, loading;
        bool quiet; // while the view is rebuilt or moved, its events are not the user's
        bool clickPending; // Mono's TreeView raises MouseClick on nodes only
        bool refocusing; // Mono gives no control the focus back when a modal dialog closes, nor to this one on a click
        string filter = "";
        Func<TreeListNode, bool> passes = n => true;
        TreeListNode focused;

        public TreeList()
        {
            BorderStyle = BorderStyle.FixedSingle;
            Columns = new TreeListColumnCollection(this);
            Nodes = new TreeListNodes(this, null);
            NodesIterator = new TreeListNodesIterator(this);
            ViewInfo = new TreeListViewInfo(tree);
            FormatConditions = new List<StyleFormatCondition>();
            Controls.Add(tree);
            Controls.Add(header);
            header.Paint += PaintHeader;
            tree.DrawNode += DrawNode;
            tree.SizeChanged += (s, e) => { header.Invalidate(); tree.Invalidate(); };
            tree.AfterSelect += (s, e) => { if (!quiet) FocusChanged(); };
            tree.AfterExpand += (s, e) => { if (!quiet && e.Node.Tag is TreeListNode n) n.expanded = true; };
            tree.AfterCollapse += (s, e) => { if (!quiet && e.Node.Tag is TreeListNode n) n.expanded = false; };
            // Only the first column can be edited, through the TreeView's label editor.
            // CellValueChanging is raised once as the edit starts and carries the node's current
            // text. DevExpress raises it while the value in its editor changes, carrying the new
            // value.
            tree.BeforeLabelEdit += (s, e) =>
            {
                var args = new CancelEventArgs(!OptionsBehavior.Editable);
                ShowingEditor?.Invoke(this, args);
                e.CancelEdit = args.Cancel;
                if (!args.Cancel) CellValueChanging?.Invoke(this, new CellValueChangedEventArgs(Columns[0], e.Node.Tag as TreeListNode, e.Node.Text));
            };
            tree.AfterLabelEdit += (s, e) =>
            {
                if (e.Label == null || !(e.Node.Tag is TreeListNode n)) return;
                e.CancelEdit = true;
                EditingValue = e.Label;
                n.SetValue(0, e.Label);
                CellValueChanged?.Invoke(this, new CellValueChangedEventArgs(Columns[0], n, e.Label));
            };
            tree.MouseDown += (s, e) => { if (e.Button == MouseButtons.Right && tree.GetNodeAt(e.Location) is TreeNode t) tree.SelectedNode = t; clickPending = true; if (!tree.Focused && FindForm()?.ContainsFocus == false) { refocusing = true; tree.Focus(); refocusing = false; } OnMouseDown(Shift(e)); };
            tree.MouseUp += (s, e) => { OnMouseUp(Shift(e)); if (clickPending) { clickPending = false; OnMouseClick(Shift(e)); } };
            tree.MouseMove += (s, e) => OnMouseMove(Shift(e));
            tree.MouseClick += (s, e) => { clickPending = false; OnMouseClick(Shift(e)); };
            tree.MouseDoubleClick += (s, e) => OnMouseDoubleClick(Shift(e));
            tree.Click += (s, e) => OnClick(e);
            tree.DoubleClick += (s, e) => OnDoubleClick(e);
            tree.KeyDown += (s, e) => OnKeyDown(e);
            tree.KeyUp += (s, e) => OnKeyUp(e);
            tree.KeyPress += (s, e) => OnKeyPress(e);
            tree.GotFocus += (s, e) => { if (!refocusing) OnGotFocus(e); };
            tree.DragEnter += (s, e) => OnDragEnter(e);
            tree.DragLeave += (s, e) => OnDragLeave(e);
            tree.DragDrop += (s, e) => OnDragDrop(e);
            tree.DragOver += (s, e) =>
            {
                OnDragOver(e);
                var node = CalcHitInfo(PointToClient(new Point(e.X, e.Y))).Node;
                if (node != null && CalcNodeDragImageIndex != null) CalcNodeDragImageIndex(this, new CalcNodeDragImageIndexEventArgs(node, e));
            };
        }

        public TreeListColumnCollection Columns { get; }
        public TreeListNodes Nodes { get; }
        public TreeListNodesIterator NodesIterator { get; }
        public TreeListViewInfo ViewInfo { get; }
        public List<StyleFormatCondition> FormatConditions { get; }
        public TreeListAppearances Appearance { get; } = new TreeListAppearances();
        public TreeListOptionsBehavior OptionsBehavior { get; } = new TreeListOptionsBehavior();
        public TreeListOptionsDragAndDrop OptionsDragAndDrop { get; } = new TreeListOptionsDragAndDrop();
        public TreeListOptionsMenu OptionsMenu { get; } = new TreeListOptionsMenu();
        public TreeListOptionsSelection OptionsSelection { get; } = new TreeListOptionsSelection();
        public TreeListOptionsView OptionsView { get; } = new TreeListOptionsView();
        public int ColumnPanelRowHeight { get { return header.Height; } set { header.Height = Math.Max(value, 20); } }
        public Rectangle CustomizationFormBounds { get; set; }
        public object EditingValue { get; private set; }
        public ImageCollection SelectImageList
        {
            get { return images; }
            set { images = value; tree.ImageList = value?.ImageList; }
        }

        public event FocusedNodeChangedEventHandler FocusedNodeChanged;
        public event CellValueChangedEventHandler CellValueChanged;
        public event CellValueChangedEventHandler CellValueChanging;
        public event CancelEventHandler ShowingEditor;
        public event CalcNodeDragImageIndexEventHandler CalcNodeDragImageIndex;

        public override bool AllowDrop { get { return tree.AllowDrop; } set { tree.AllowDrop = value; } }
        public new bool Focused => tree.Focused;
        public new bool Focus() => tree.Focus();

        public void BeginInit() { }
        public void EndInit() { ColumnsChanged(); }

        MouseEventArgs Shift(MouseEventArgs e) => new MouseEventArgs(e.Button, e.Clicks, e.X + tree.Left, e.Y + tree.Top, e.Delta);

        List<TreeListColumn> ShownColumns =>
            Columns.Where(c => c.Visible && c.VisibleIndex >= 0).OrderBy(c => c.VisibleIndex).DefaultIfEmpty(Columns[0]).Where(c => c != null).ToList();

        internal void ColumnsChanged()
        {
            header.Visible = OptionsView.ShowColumns;
            tree.LabelEdit = OptionsBehavior.Editable;
            tree.DrawMode = ShownColumns.Count > 1 ? TreeViewDrawMode.OwnerDrawText : TreeViewDrawMode.Normal;
            header.Invalidate();
            tree.Invalidate();
        }

        /// <summary>Left edges of the shown columns, the widths spread over the client width.</summary>
        int[] ColumnLefts(List<TreeListColumn> cols)
        {
            int total = Math.Max(1, cols.Sum(c => c.Width)), width = tree.ClientSize.Width, x = 0;
            var lefts = new int[cols.Count];
            for (int i = 0; i < cols.Count; i++) { lefts[i] = x; x += cols[i].Width * width / total; }
            return lefts;
        }

        void PaintHeader(object sender, PaintEventArgs e)
        {
            var cols = ShownColumns;
            var lefts = ColumnLefts(cols);
            e.Graphics.FillRectangle(SystemBrushes.Control, header.ClientRectangle);
            for (int i = 0; i < cols.Count; i++)
            {
                int right = i + 1 < cols.Count ? lefts[i + 1] : header.Width;
                var r = new Rectangle(lefts[i], 0, right - lefts[i], header.Height);
                ControlPaint.DrawBorder3D(e.Graphics, r, Border3DStyle.RaisedInner);
                TextRenderer.DrawText(e.Graphics, cols[i].Caption, Font, r, SystemColors.ControlText,
                    TextFormatFlags.VerticalCenter | TextFormatFlags.HorizontalCenter | TextFormatFlags.PathEllipsis);
            }
        }

        void DrawNode(object sender, DrawTreeNodeEventArgs e)
        {
            var node = e.Node.Tag as TreeListNode;
            if (node == null || e.Bounds.IsEmpty) { e.DrawDefault = true; return; }
            var cols = ShownColumns;
            var lefts = ColumnLefts(cols);
            bool selected = (e.State & TreeNodeStates.Selected) != 0;
            var row = new Rectangle(e.Bounds.X, e.Bounds.Y, tree.ClientSize.Width - e.Bounds.X, e.Bounds.Height);
            var back = selected ? SystemColors.Highlight : e.Node.BackColor.IsEmpty ? tree.BackColor : e.Node.BackColor;
            using (var b = new SolidBrush(back)) e.Graphics.FillRectangle(b, row);
            var fore = selected ? SystemColors.HighlightText : tree.ForeColor;
            for (int i = 0; i < cols.Count; i++)
            {
                int left = i == 0 ? e.Bounds.X : Math.Max(lefts[i], e.Bounds.X);
                int right = i + 1 < cols.Count ? lefts[i + 1] : tree.ClientSize.Width;
                var r = new Rectangle(left, e.Bounds.Y, Math.Max(0, right - left), e.Bounds.Height);
                var flags = TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis |
                    (cols[i].AppearanceCell.TextOptions.HAlignment == HorzAlignment.Center ? TextFormatFlags.HorizontalCenter : TextFormatFlags.Left);
                TextRenderer.DrawText(e.Graphics, node.GetDisplayText(cols[i].AbsoluteIndex), tree.Font, r, fore, flags);
            }
        }

        // ---- the view ----

        TreeNode MakeView(TreeListNode node)
        {
            var t = new TreeNode { Tag = node };
            node.View = t;
            Decorate(node);
            foreach (var c in node.Nodes.List) if (passes(c)) t.Nodes.Add(MakeView(c));
            if (node.expanded) t.Expand();
            return t;
        }

        void Decorate(TreeListNode node)
        {
            var t = node.View;
            if (t == null) return;
            var first = ShownColumns.FirstOrDefault();
            t.Text = first == null ? "" : node.GetDisplayText(first.AbsoluteIndex);
            var imageColumn = Columns["ImageIndex"];
            if (imageColumn != null && images != null)
            {
                int i;
                var v = node.GetValue(imageColumn);
                t.ImageIndex = t.SelectedImageIndex = v != null && int.TryParse(Convert.ToString(Convert.ChangeType(v, v is Enum ? Enum.GetUnderlyingType(v.GetType()) : v.GetType())), out i) ? i : -1;
            }
            var rule = FormatConditions.FirstOrDefault(f => f.Matches(node) && f.Appearance.Options.UseBackColor);
            t.BackColor = rule?.Appearance.BackColor ?? Color.Empty;
        }

        internal void UpdateView(TreeListNode node)
        {
            if (filter.Length > 0) Rebuild();
            else Decorate(node);
        }

        void Rebuild()
        {
            if (loading > 0) return;
            quiet = true;
            tree.BeginUpdate();
            tree.Nodes.Clear();
            ClearViews(Nodes);
            foreach (var n in Nodes.List) if (passes(n)) tree.Nodes.Add(MakeView(n));
            tree.EndUpdate();
            tree.SelectedNode = focused?.View; // a row the filter hides keeps the focus
            quiet = false;
        }

        static void ClearViews(TreeListNodes nodes)
        {
            foreach (var n in nodes.List) { n.View = null; ClearViews(n.Nodes); }
        }

        TreeNodeCollection ViewCollection(TreeListNode parent) => parent == null ? tree.Nodes : parent.View?.Nodes;

        void FocusChanged()
        {
            var now = tree.SelectedNode?.Tag as TreeListNode;
            if (now == focused) return;
            var old = focused;
            focused = now;
            FocusedNodeChanged?.Invoke(this, new FocusedNodeChangedEventArgs(old, now));
        }

        // ---- nodes ----

        public TreeListNode AppendNode(object nodeData, int parentNodeId)
        {
            TreeListNode parent;
            byId.TryGetValue(parentNodeId, out parent);
            return AppendNode(nodeData, parent);
        }

        public TreeListNode AppendNode(object nodeData, TreeListNode parentNode)
        {
            var node = new TreeListNode(this, parentNode, nextId++);
            byId[node.Id] = node;
            if (nodeData is object[] values) Array.Copy(values, node.Values, Math.Min(values.Length, node.Values.Length));
            else if (nodeData != null && node.Values.Length > 0) node.Values[0] = nodeData;
            (parentNode?.Nodes ?? Nodes).List.Add(node);
            if (filter.Length > 0) Rebuild();
            else if (loading == 0 || parentNode?.View != null) ViewCollection(parentNode)?.Add(MakeView(node));
            FocusFirst();
            return node;
        }

        public void DeleteNode(TreeListNode node)
        {
            if (node == null) return;
            (node.ParentNode?.Nodes ?? Nodes).List.Remove(node);
            Forget(node);
            node.View?.Remove();
            if (focused == node) { FocusChanged(); FocusFirst(); }
        }

        void Forget(TreeListNode node)
        {
            byId.Remove(node.Id);
            foreach (var c in node.Nodes.List) Forget(c);
        }

        public void ClearNodes()
        {
            Nodes.List.Clear();
            byId.Clear();
            nextId = 0;
            tree.Nodes.Clear();
            tree.SelectedNode = null; // Mono's tree view keeps a removed node selected
            FocusChanged();
        }

        public int GetNodeIndex(TreeListNode node) => node == null ? -1 : (node.ParentNode?.Nodes ?? Nodes).List.IndexOf(node);

        public void SetNodeIndex(TreeListNode node, int index)
        {
            var list = (node.ParentNode?.Nodes ?? Nodes).List;
            list.Remove(node);
            index = Math.Max(0, Math.Min(index, list.Count));
            list.Insert(index, node);
            var views = ViewCollection(node.ParentNode);
            if (node.View == null || views == null || filter.Length > 0) { Rebuild(); return; }
            quiet = true;
            node.View.Remove();
            views.Insert(Math.Min(index, views.Count), node.View);
            if (node.expanded) node.View.Expand();
            tree.SelectedNode = focused?.View;
            quiet = false;
        }

        public void BeginUnboundLoad() { if (loading++ == 0) tree.BeginUpdate(); }
        public void EndUnboundLoad() { if (loading > 0 && --loading == 0) { tree.EndUpdate(); FocusFirst(); } }

        /// <summary>As long as there are rows, one of them has the focus.</summary>
        void FocusFirst()
        {
            if (focused == null && loading == 0 && Nodes.Count > 0) FocusedNode = Nodes.FirstNode;
        }

        public TreeListNode FocusedNode
        {
            get { return focused; }
            set { tree.SelectedNode = value?.View; FocusChanged(); }
        }
        public void SetFocusedNode(TreeListNode node) { FocusedNode = node; }

        public void ExpandAll() { SetExpanded(Nodes, true); tree.ExpandAll(); }
        public void CollapseAll() { SetExpanded(Nodes, false); tree.CollapseAll(); }
        static void SetExpanded(TreeListNodes nodes, bool value)
        {
            foreach (var n in nodes.List) { n.expanded = value; SetExpanded(n.Nodes, value); }
        }

        /// <summary>The rows a user can see: those that pass the filter, inside expanded parents.</summary>
        List<TreeListNode> VisibleNodes()
        {
            var list = new List<TreeListNode>();
            Action<TreeListNodes> walk = null;
            walk = nodes => { foreach (var n in nodes.List) if (passes(n)) { list.Add(n); if (n.expanded) walk(n.Nodes); } };
            walk(Nodes);
            return list;
        }
        public int VisibleNodesCount => VisibleNodes().Count;
        public TreeListNode GetNodeByVisibleIndex(int index)
        {
            var list = VisibleNodes();
            return index >= 0 && index < list.Count ? list[index] : null;
        }
        public int TopVisibleNodeIndex => tree.TopNode?.Tag is TreeListNode n ? VisibleNodes().IndexOf(n) : 0;

        /// <summary>
        /// Only None, Column (anywhere on the header), Empty, Cell and Button come back. Button
        /// covers the part of a row left of its image or text. DevExpress also reports kinds such
        /// as RowIndicator or StateImage, which this stub never gives.
        /// </summary>
        public TreeListHitInfo CalcHitInfo(Point pt)
        {
            var info = new TreeListHitInfo { MousePoint = pt, HitInfoType = HitInfoType.None };
            if (header.Visible && header.Bounds.Contains(pt)) { info.HitInfoType = HitInfoType.Column; return info; }
            var p = new Point(pt.X - tree.Left, pt.Y - tree.Top);
            var t = tree.GetNodeAt(p);
            if (t == null) { info.HitInfoType = HitInfoType.Empty; return info; }
            info.Node = t.Tag as TreeListNode;
            int textLeft = t.Bounds.Left - (tree.ImageList != null ? tree.ImageList.ImageSize.Width + 3 : 0);
            info.HitInfoType = p.X >= textLeft ? HitInfoType.Cell : HitInfoType.Button;
            return info;
        }

        /// <summary>"[Field]='x'" or "[Field]&lt;&gt;'x'" keeps the rows (whose parents are kept)
        /// with that value; empty keeps all.</summary>
        public string ActiveFilterString
        {
            get { return filter; }
            // A string of any other form still comes back from the getter but keeps every row.
            // DevExpress parses its whole criteria language instead.
            set
            {
                filter = value ?? "";
                var m = Regex.Match(filter, @"^\s*\[(.+?)\]\s*(<>|=)\s*'(.*)'\s*$");
                if (!m.Success) passes = n => true;
                else
                {
                    string name = m.Groups[1].Value, op = m.Groups[2].Value, text = m.Groups[3].Value;
                    passes = n => (Convert.ToString(n.GetValue(name)) == text) == (op == "=");
                }
                Rebuild();
            }
        }

        /// <summary>Reads the nodes from a file: &lt;TreeList&gt; holding nested &lt;Node&gt; elements,
        /// each with one &lt;Value&gt; per column (an optional Type attribute names its .NET type).</summary>
        public void ImportFromXml(string path)
        {
            var doc = new XmlDocument();
            doc.Load(path);
            ClearNodes();
            BeginUnboundLoad();
            Import(doc.DocumentElement, null);
            EndUnboundLoad();
            Rebuild();
        }

        void Import(XmlElement element, TreeListNode parent)
        {
            foreach (var e in element.ChildNodes.OfType<XmlElement>().Where(x => x.Name == "Node"))
            {
                var values = e.ChildNodes.OfType<XmlElement>().Where(x => x.Name == "Value").Select(v =>
                {
                    var type = v.GetAttribute("Type");
                    return type.Length == 0 ? v.InnerText : Convert.ChangeType(v.InnerText, Type.GetType(type, true), System.Globalization.CultureInfo.InvariantCulture);
                }).ToArray();
                var node = AppendNode(values, parent);
                node.expanded = e.GetAttribute("Expanded") == "true";
                Import(e, node);
            }
        }

        /// <summary>Previews a print of the rows as they are shown, one line a row, on Letter pages (100 dpi,
        /// one-inch margins) in a preview window whose Print button sends them to the printer. Mono's own preview
        /// needs an installed printer even to draw the pages, so they are drawn on bitmaps here.</summary>
        public void ShowPrintPreview()
        {
            // The rows go out as plain text, indented four spaces a level, with cells joined by
            // four spaces and no header or grid lines. DevExpress prints the control as it looks
            // through its own printing library.
            var lines = new List<string>();
            var cols = ShownColumns;
            foreach (var n in VisibleNodes())
                lines.Add(new string(' ', n.Level * 4) + string.Join("    ", cols.Select(c => n.GetDisplayText(c.AbsoluteIndex))));
            int next = 0;
            Func<Graphics, Rectangle, bool> drawPage = (g, m) =>
            {
                float y = m.Top, h = Font.GetHeight(g);
                while (next < lines.Count && y + h <= m.Bottom) { g.DrawString(lines[next++], Font, Brushes.Black, m.Left, y); y += h; }
                return next < lines.Count;
            };
            var pages = new List<Bitmap>();
            do
            {
                pages.Add(new Bitmap(850, 1100));
                using (var g = Graphics.FromImage(pages[pages.Count - 1])) { g.Clear(Color.White); drawPage(g, new Rectangle(100, 100, 650, 900)); }
            } while (next < lines.Count);
            using (var doc = new PrintDocument())
            using (var dialog = new Form { Text = "Print Preview", Size = new Size(900, 700), StartPosition = FormStartPosition.CenterParent, ShowInTaskbar = false })
            {
                doc.BeginPrint += (s, e) => next = 0;
                doc.PrintPage += (s, e) => e.HasMorePages = drawPage(e.Graphics, e.MarginBounds);
                var list = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoScroll = true, FlowDirection = FlowDirection.TopDown, WrapContents = false, BackColor = Color.Gray };
                list.Controls.AddRange(pages.Select(p => new PictureBox { Image = p, Size = p.Size, Margin = new Padding(20) }).ToArray());
                var print = new Button { Text = "Print", Dock = DockStyle.Top };
                print.Click += (s, e) => { try { doc.Print(); } catch (InvalidPrinterException ex) { MessageBox.Show(dialog, ex.Message, dialog.Text); } };
                dialog.Controls.AddRange(new Control[] { list, print });
                dialog.ShowDialog(FindForm());
            }
            pages.ForEach(p => p.Dispose());
        }
    }
}
