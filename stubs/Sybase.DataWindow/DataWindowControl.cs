// Stands in for DataWindow .NET (Sybase.DataWindow.DataWindowControl): the visual DataWindow. Shows the primary
// buffer of its DataWindow in a grid (columns and headings from the definition) that a user can read, select,
// edit and scroll, and raises the DataWindow events (RowFocusChanging/Changed, ItemChanged, ItemFocusChanged,
// EditChanged, Click, DoubleClick, Begin/EndRetrieve ...).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlTypes;
using System.Drawing;
using System.Drawing.Printing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Sybase.DataWindow.Shared;

namespace Sybase.DataWindow
{
    public class DataWindowControl : UserControl, IDataWindowBase
    {
        /// <summary>The DataWindow the control shows.</summary>
        internal readonly ControlStore Store;
        private readonly DataGridView _grid;
        private readonly List<(int column, DwNode node)> _shown = new List<(int, DwNode)>();
        private readonly HashSet<DwRow> _selected = new HashSet<DwRow>();
        private DwDefinition _shownDefinition;
        private string _shownLayout;

        /// <summary>What the grid's columns are made from, so a Modify that changes none of it keeps the grid as it is.</summary>
        private string LayoutSignature()
        {
            var definition = Store.Definition;
            if (definition == null) return "";
            var sb = new StringBuilder(definition.DataWindowNode?.Get("readonly"));
            foreach (var n in definition.Nodes)
                if (n.Statement == null && n.Name != null)
                    sb.Append('|').Append(n.Kind).Append(n.Name).Append(n.Get("band")).Append(n.Get("id")).Append(n.Get("visible")).Append(n.Get("x"))
                      .Append(n.Get("width")).Append(n.Get("text")).Append(n.Get("tabsequence")).Append(n.Get("protect"));
            return sb.ToString();
        }
        private DwData _shownData;
        private int _shownVersion = -1;
        private bool _redraw = true;
        private bool _syncing;
        private Point _mouse;

        public event BeginRetrieveEventHandler BeginRetrieve;
        public event EndRetrieveEventHandler EndRetrieve;
        public event RowRetrievedEventHandler RowRetrieved;
        public event DataWindowCreatedEventHandler DataWindowCreated;
        public event RowFocusChangedEventHandler RowFocusChanged;
        public event RowFocusChangingEventHandler RowFocusChanging;
        public event ItemChangedEventHandler ItemChanged;
        public event ItemFocusChangedEventHandler ItemFocusChanged;
        public event EditChangedEventHandler EditChanged;

        /// <summary>The inner DataStore: raises its events as the control's.</summary>
        internal sealed class ControlStore : DataStore
        {
            private readonly DataWindowControl _owner;
            public ControlStore(DataWindowControl owner) { _owner = owner; }
            protected override void OnBeginRetrieve(BeginRetrieveEventArgs e) => _owner.OnBeginRetrieve(e);
            protected override void OnEndRetrieve(EndRetrieveEventArgs e) => _owner.OnEndRetrieve(e);
            protected override void OnRowRetrieved(RowRetrievedEventArgs e) => _owner.OnRowRetrieved(e);
            protected override void OnDataWindowCreated(DataWindowCreatedEventArgs e) => _owner.OnDataWindowCreated(e);
        }

        public DataWindowControl()
        {
            Store = new ControlStore(this);
            _grid = new ItemGrid(this)
            {
                Dock = DockStyle.Fill,
                VirtualMode = true,
                AllowUserToAddRows = false,
                AllowUserToDeleteRows = false,
                AllowUserToResizeRows = false,
                RowHeadersWidth = 24,
                SelectionMode = DataGridViewSelectionMode.CellSelect,
                MultiSelect = false,
                BackgroundColor = SystemColors.Window,
                BorderStyle = System.Windows.Forms.BorderStyle.None,
                EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2,
            };
            _grid.CellValueNeeded += Grid_CellValueNeeded;
            _grid.CellValuePushed += Grid_CellValuePushed;
            _grid.CurrentCellChanged += Grid_CurrentCellChanged;
            _grid.CellFormatting += Grid_CellFormatting;
            _grid.EditingControlShowing += Grid_EditingControlShowing;
            _grid.CellClick += (s, e) => OnClick(EventArgs.Empty);
            _grid.CellDoubleClick += (s, e) => OnDoubleClick(EventArgs.Empty);
            _grid.MouseMove += (s, e) => { _mouse = e.Location; OnMouseMove(e); };
            _grid.MouseDown += (s, e) => { _mouse = e.Location; OnMouseDown(e); };
            _grid.MouseUp += (s, e) => OnMouseUp(e);
            _grid.MouseClick += (s, e) => OnMouseClick(e);
            _grid.KeyDown += (s, e) => OnKeyDown(e);
            _grid.KeyUp += (s, e) => OnKeyUp(e);
            _grid.KeyPress += (s, e) => OnKeyPress(e);
            _grid.DataError += (s, e) => e.ThrowException = false;
            Controls.Add(_grid);
        }

        /// <summary>
        /// The grid's window answers the edit messages sent to the focused window as a DataWindow's edit control does:
        /// cut, paste and select in the current item's edit (begun with its text selected), undo there, copy of the
        /// edit's selection or else of the current item's text; where the item can't be edited (a list), select all
        /// selects every row.
        /// </summary>
        private sealed class ItemGrid : DataGridView
        {
            private const int WM_CUT = 0x300, WM_COPY = 0x301, WM_PASTE = 0x302, EM_SETSEL = 0xB1, EM_UNDO = 0xC7;
            private readonly DataWindowControl _owner;
            public ItemGrid(DataWindowControl owner) { _owner = owner; }

            protected override void WndProc(ref Message m)
            {
                if ((m.Msg != WM_CUT && m.Msg != WM_COPY && m.Msg != WM_PASTE && m.Msg != EM_SETSEL && m.Msg != EM_UNDO) || CurrentCell == null)
                {
                    base.WndProc(ref m);
                    return;
                }
                if (m.Msg != WM_COPY && m.Msg != EM_UNDO && !IsCurrentCellInEditMode) BeginEdit(true);
                var edit = IsCurrentCellInEditMode ? EditingControl as TextBoxBase : null;
                switch (m.Msg)
                {
                    case WM_COPY:
                        if (edit != null && edit.SelectionLength > 0) edit.Copy();
                        else if (_owner.GetText() != "") Clipboard.SetText(_owner.GetText());
                        break;
                    case WM_CUT: edit?.Cut(); break;
                    case WM_PASTE: edit?.Paste(); break;
                    case EM_UNDO: edit?.Undo(); break;
                    case EM_SETSEL:
                        int start = m.WParam.ToInt32(), end = m.LParam.ToInt32();
                        if (edit == null) _owner.SelectRow(0, start >= 0);
                        else if (start < 0) edit.SelectionLength = 0;
                        else edit.Select(start, (end < 0 ? edit.TextLength : end) - start);
                        break;
                }
            }
        }

        protected virtual void OnBeginRetrieve(BeginRetrieveEventArgs e) => BeginRetrieve?.Invoke(this, e);
        protected virtual void OnEndRetrieve(EndRetrieveEventArgs e) => EndRetrieve?.Invoke(this, e);
        protected virtual void OnRowRetrieved(RowRetrievedEventArgs e) => RowRetrieved?.Invoke(this, e);
        protected virtual void OnDataWindowCreated(DataWindowCreatedEventArgs e) { Changed(); DataWindowCreated?.Invoke(this, e); }
        protected virtual void OnRowFocusChanged(RowFocusChangedEventArgs e) => RowFocusChanged?.Invoke(this, e);
        protected virtual void OnRowFocusChanging(RowFocusChangingEventArgs e) => RowFocusChanging?.Invoke(this, e);
        protected virtual void OnItemChanged(ItemChangedEventArgs e) => ItemChanged?.Invoke(this, e);
        protected virtual void OnItemFocusChanged(ItemFocusChangedEventArgs e) => ItemFocusChanged?.Invoke(this, e);
        protected virtual void OnEditChanged(EditChangedEventArgs e) => EditChanged?.Invoke(this, e);

        // ---------------------------------------------------------------- showing the rows

        /// <summary>Brings the grid in line with the DataWindow (columns, row count, values).</summary>
        internal void Changed()
        {
            if (!_redraw || IsDisposed) return;
            // Rows retrieved on a worker thread are shown by the control's own thread.
            if (IsHandleCreated && InvokeRequired) { BeginInvoke((Action)Changed); return; }
            if (Store.Definition != _shownDefinition || LayoutSignature() != _shownLayout) BuildColumns();
            int count = Store.Definition == null || _grid.ColumnCount == 0 ? 0 : Store.RowCount;
            _syncing = true;
            try
            {
                if (_grid.RowCount != count) _grid.RowCount = count;
                // Rows retrieved anew (also through a DataStore sharing the data): their current row is a new one.
                if (Store.Data != _shownData || Store.Data.Clears != _shownClears) _reportedRow = 0;
                _shownClears = Store.Data.Clears;
                _shownData = Store.Data;
                _shownVersion = Store.Data.Version;
                int current = Store.GetRow();
                if (current >= 1 && current <= count && _grid.ColumnCount > 0 && (_grid.CurrentCell == null || _grid.CurrentCell.RowIndex != current - 1))
                    _grid.CurrentCell = _grid.Rows[current - 1].Cells[Math.Max(0, _grid.CurrentCell?.ColumnIndex ?? 0)];
            }
            finally { _syncing = false; }
            _grid.Invalidate();
            // A new current row (after a retrieve, SetRow, InsertRow ...) is reported like one the user picks.
            int row = Store.GetRow();
            if (row != _reportedRow)
            {
                _reportedRow = row;
                if (row > 0) OnRowFocusChanged(new RowFocusChangedEventArgs(row));
            }
        }

        private int _reportedRow, _shownClears;

        private void BuildColumns()
        {
            _shownDefinition = Store.Definition;
            _shownLayout = LayoutSignature();
            _grid.Columns.Clear();
            _shown.Clear();
            var definition = Store.Definition;
            if (definition == null) return;
            var columns = definition.Columns;
            // Only column and compute objects in the detail band become grid columns, ordered by
            // their x position, with headings taken from the matching "_t" text objects. No other
            // object or band of the definition is drawn, whereas DataWindow .NET renders every
            // object of the definition at its own position and band.
            var nodes = definition.Nodes.Where(n => n.Statement == null && string.Equals(n.Get("band"), "detail", StringComparison.OrdinalIgnoreCase)
                    && (n.Kind.Equals("column", StringComparison.OrdinalIgnoreCase) || n.Kind.Equals("compute", StringComparison.OrdinalIgnoreCase)))
                .OrderBy(n => int.TryParse(n.Get("x"), out int x) ? x : 0).ToList();
            if (nodes.Count == 0)
                for (int c = 0; c < columns.Count; c++) _shown.Add((c, null));
            foreach (var node in nodes)
            {
                if (node.Get("visible") == "0") continue;
                int index = node.Kind.Equals("column", StringComparison.OrdinalIgnoreCase) && int.TryParse(node.Get("id"), out int id) ? id - 1 : -1;
                _shown.Add((index, node));
            }
            bool readOnly = DwColumn.IsYes(definition.DataWindowNode?.Get("readonly"));
            foreach (var (column, node) in _shown)
            {
                string name = node?.Name ?? columns[column].Name;
                string heading = definition.VisualObject(name + "_t")?.Get("text") ?? name;
                var gridColumn = new DataGridViewTextBoxColumn
                {
                    Name = name,
                    HeaderText = heading,
                    SortMode = DataGridViewColumnSortMode.NotSortable,
                    ReadOnly = readOnly || column < 0 || node?.Get("tabsequence") == "0" || node?.Get("protect") == "1",
                };
                if (node != null && int.TryParse(node.Get("width"), out int width) && width > 0)
                    gridColumn.Width = Math.Max(20, Utility.UnitsToPixels(width, Axis.X_Axis));
                _grid.Columns.Add(gridColumn);
            }
        }

        private void Grid_CellValueNeeded(object sender, DataGridViewCellValueEventArgs e)
        {
            if (e.RowIndex >= Store.RowCount || e.ColumnIndex >= _shown.Count) return;
            var (column, node) = _shown[e.ColumnIndex];
            e.Value = DisplayText(e.RowIndex + 1, column, node);
        }

        /// <summary>The text a cell shows: code table / drop-down display value, or the value in the column's format.</summary>
        private string DisplayText(int row, int column, DwNode node)
        {
            object value;
            if (column < 0)
            {
                try { value = new DwExpression(node.Get("expression")).Evaluate(Store, row); }
                catch (Exception) { return "#error"; }
            }
            else value = Store.Data.Primary[row - 1].Values[column];
            if (value == null) return "";
            if (column >= 0)
            {
                string display = Store.DisplayValue(column, value);
                if (display != (DwExpression.ToText(value) ?? "")) return display;
            }
            string format = node?.Get("format");
            if (string.IsNullOrEmpty(format) || format == "[general]")
                return value is DateTime d ? (d.TimeOfDay == TimeSpan.Zero ? d.ToShortDateString() : d.ToString()) : Convert.ToString(value, CultureInfo.CurrentCulture);
            var type = value is DateTime ? MaskDataType.DateTimeMask : DwExpression.IsNumber(value) ? MaskDataType.NumericMask : MaskDataType.StringMask;
            return MaskBase.ParseMask(type, format.Split('\t')[0], CultureInfo.CurrentCulture, false).Format(value);
        }

        private void Grid_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.RowIndex < 0 || e.RowIndex >= Store.RowCount) return;
            if (_selected.Contains(Store.Data.Primary[e.RowIndex]))
            {
                e.CellStyle.BackColor = SystemColors.Highlight;
                e.CellStyle.ForeColor = SystemColors.HighlightText;
            }
        }

        /// <summary>An edit: ItemChanged decides; accepted text becomes the item's value.</summary>
        private void Grid_CellValuePushed(object sender, DataGridViewCellValueEventArgs e)
        {
            if (e.RowIndex >= Store.RowCount || e.ColumnIndex >= _shown.Count) return;
            var (column, node) = _shown[e.ColumnIndex];
            if (column < 0) return;
            string text = Convert.ToString(e.Value, CultureInfo.CurrentCulture) ?? "";
            var args = new ItemChangedEventArgs(e.RowIndex + 1, Store.Definition.Columns[column].Name, text);
            OnItemChanged(args);
            if (args.Action != ItemChangedAction.Accept) { _grid.InvalidateCell(e.ColumnIndex, e.RowIndex); return; }
            try
            {
                object value = Store.DataValueOf(column, text);
                var type = Store.Definition.Columns[column].ValueType;
                if (value is string shown && type != typeof(string))
                {
                    // typed in the user's culture
                    if (shown == "") value = null;
                    else if (type == typeof(DateTime) && DateTime.TryParse(shown, CultureInfo.CurrentCulture, DateTimeStyles.None, out DateTime d)) value = d;
                    else if (type != typeof(DateTime) && decimal.TryParse(shown, NumberStyles.Any, CultureInfo.CurrentCulture, out decimal n)) value = n;
                }
                Store.Set(e.RowIndex + 1, column, value);
                _lastAccept = 1;
            }
            catch (MethodFailureException) { _lastAccept = -1; }
            _shownVersion = Store.Data.Version;
        }

        private int _lastAccept = 1;
        private int _focusColumn = -1;

        private void Grid_CurrentCellChanged(object sender, EventArgs e)
        {
            if (_syncing || _grid.CurrentCell == null) return;
            int newRow = _grid.CurrentCell.RowIndex + 1, oldRow = Store.GetRow();
            if (newRow != oldRow)
            {
                var changing = new RowFocusChangingEventArgs(oldRow, newRow);
                OnRowFocusChanging(changing);
                if (changing.Cancel && oldRow >= 1 && oldRow <= _grid.RowCount)
                {
                    _syncing = true;
                    try { _grid.CurrentCell = _grid.Rows[oldRow - 1].Cells[_grid.CurrentCell.ColumnIndex]; }
                    finally { _syncing = false; }
                    return;
                }
                Store.SetRow(newRow);
                _reportedRow = newRow;
                OnRowFocusChanged(new RowFocusChangedEventArgs(newRow));
            }
            if (_grid.CurrentCell.ColumnIndex != _focusColumn)
            {
                _focusColumn = _grid.CurrentCell.ColumnIndex;
                var (column, node) = _shown[_focusColumn];
                if (column >= 0) Store.SetColumn((short)(column + 1));
                OnItemFocusChanged(new ItemFocusChangedEventArgs(newRow, node?.Name ?? (column >= 0 ? Store.Definition.Columns[column].Name : "")));
            }
        }

        private void Grid_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            e.Control.TextChanged -= EditingControl_TextChanged;
            e.Control.TextChanged += EditingControl_TextChanged;
        }

        private void EditingControl_TextChanged(object sender, EventArgs e)
        {
            if (_grid.CurrentCell == null || !_grid.IsCurrentCellInEditMode) return;
            OnEditChanged(new EditChangedEventArgs(_grid.CurrentCell.RowIndex + 1, _grid.Columns[_grid.CurrentCell.ColumnIndex].Name, ((Control)sender).Text));
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            Application.Idle += Application_Idle;
            Changed();
        }

        protected override void OnHandleDestroyed(EventArgs e)
        {
            Application.Idle -= Application_Idle;
            base.OnHandleDestroyed(e);
        }

        /// <summary>Rows changed through another DataStore sharing the data show up too.</summary>
        private void Application_Idle(object sender, EventArgs e)
        {
            if (Store.Definition != _shownDefinition || Store.Data != _shownData || Store.Data.Version != _shownVersion) Changed();
        }

        // ---------------------------------------------------------------- visual members

        public int CurrentRow
        {
            get => Store.GetRow();
            set => SetRow(value);
        }

        public int GetRow() => Store.GetRow();

        public void SetRow(int row)
        {
            Store.SetRow(row);
            Changed();
        }

        public void SetColumn(string column) => Store.SetColumn(column);
        public void SetColumn(short column) => Store.SetColumn(column);
        public string GetColumnName() => Store.GetColumnName();

        public void ScrollToRow(int row)
        {
            if (row < 1 || row > Store.RowCount) return;
            SetRow(row);
            if (_grid.RowCount >= row) _grid.FirstDisplayedScrollingRowIndex = row - 1;
        }

        public void SetRedrawOff() { _redraw = false; _grid.SuspendLayout(); }

        public void SetRedrawOn()
        {
            _redraw = true;
            _grid.ResumeLayout();
            Changed();
        }

        public void SelectRow(int row, bool select)
        {
            var rows = row == 0 ? Store.Data.Primary.ToList() : new List<DwRow> { Store.RowAt(row, DataBuffer.Primary) };
            foreach (var r in rows) { if (select) _selected.Add(r); else _selected.Remove(r); }
            _grid.Invalidate();
        }

        public bool IsSelected(int row) => row >= 1 && row <= Store.RowCount && _selected.Contains(Store.Data.Primary[row - 1]);

        /// <summary>The first selected row after startRow, 0 when there is none.</summary>
        public int GetSelectedRow(int startRow)
        {
            for (int row = Math.Max(1, startRow + 1); row <= Store.RowCount; row++)
                if (_selected.Contains(Store.Data.Primary[row - 1])) return row;
            return 0;
        }

        /// <summary>The object and row under the mouse pointer.</summary>
        public ObjectAtPointer ObjectUnderMouse
        {
            get
            {
                var hit = _grid.HitTest(_mouse.X, _mouse.Y);
                if (hit.ColumnIndex < 0 || hit.ColumnIndex >= _shown.Count)
                    return new ObjectAtPointer(new GraphicObject("datawindow", "datawindow"), hit.RowIndex + 1, hit.RowIndex >= 0 ? BandType.Detail : BandType.Header);
                string name = _grid.Columns[hit.ColumnIndex].Name;
                if (hit.Type == DataGridViewHitTestType.ColumnHeader) return new ObjectAtPointer(new GraphicObject(name + "_t", "text"), 0, BandType.Header);
                return new ObjectAtPointer(new GraphicObject(name, _shown[hit.ColumnIndex].column >= 0 ? "column" : "compute"), hit.RowIndex + 1, BandType.Detail);
            }
        }

        public ObjectAtPointer ObjectAtPointer => ObjectUnderMouse;

        private DataWindowBorderStyle _borderStyle = DataWindowBorderStyle.Fixed3D;

        public new DataWindowBorderStyle BorderStyle
        {
            get => _borderStyle;
            set
            {
                _borderStyle = value;
                base.BorderStyle = value == DataWindowBorderStyle.None ? System.Windows.Forms.BorderStyle.None
                    : value == DataWindowBorderStyle.FixedSingle ? System.Windows.Forms.BorderStyle.FixedSingle : System.Windows.Forms.BorderStyle.Fixed3D;
            }
        }

        private DataWindowScrollBars _scrollBars = DataWindowScrollBars.Both;

        public DataWindowScrollBars ScrollBars
        {
            get => _scrollBars;
            set
            {
                _scrollBars = value;
                switch (value)
                {
                    case DataWindowScrollBars.None: _grid.ScrollBars = System.Windows.Forms.ScrollBars.None; break;
                    case DataWindowScrollBars.Horizontal: case DataWindowScrollBars.AutoHorizontal: _grid.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal; break;
                    case DataWindowScrollBars.Vertical: case DataWindowScrollBars.AutoVertical: _grid.ScrollBars = System.Windows.Forms.ScrollBars.Vertical; break;
                    default: _grid.ScrollBars = System.Windows.Forms.ScrollBars.Both; break;
                }
            }
        }

        /// <summary>The text being edited in the current cell (else the current item's text).</summary>
        public string GetText()
        {
            if (_grid.IsCurrentCellInEditMode && _grid.EditingControl != null) return _grid.EditingControl.Text;
            if (_grid.CurrentCell == null) return "";
            return Convert.ToString(_grid.CurrentCell.Value, CultureInfo.CurrentCulture) ?? "";
        }

        public int SetText(string text)
        {
            if (_grid.CurrentCell == null) return -1;
            if (!_grid.IsCurrentCellInEditMode) _grid.BeginEdit(false);
            if (_grid.EditingControl != null) _grid.EditingControl.Text = text;
            return 1;
        }

        /// <summary>Applies the text being edited to the item (through ItemChanged); -1 when it was rejected.</summary>
        public int AcceptText()
        {
            _lastAccept = 1;
            if (_grid.IsCurrentCellInEditMode) _grid.EndEdit();
            return _lastAccept;
        }

        public int Retrieve(params object[] arguments)
        {
            int rows = Store.Retrieve(arguments);
            _selected.Clear();
            Changed();
            return rows;
        }

        public int Retrieve(DataTable table)
        {
            int rows = Store.Retrieve(table);
            _selected.Clear();
            Changed();
            return rows;
        }

        public int UpdateData() => UpdateData(true, true);
        public int UpdateData(bool acceptText) => UpdateData(acceptText, true);

        public int UpdateData(bool acceptText, bool resetFlag)
        {
            if (acceptText && AcceptText() < 0) return -1;
            return Store.UpdateData(acceptText, resetFlag);
        }

        public string Describe(string propertyList) => Store.Describe(propertyList);

        public string Modify(string modifyText)
        {
            string result = Store.Modify(modifyText);
            Changed();
            return result;
        }

        public int ShowSaveAsDialog()
        {
            using (var dialog = new SaveFileDialog { Filter = "CSV (*.csv)|*.csv|Text (*.txt)|*.txt|XML (*.xml)|*.xml|HTML (*.htm)|*.htm|PDF (*.pdf)|*.pdf" })
            {
                if (dialog.ShowDialog(this) != DialogResult.OK) return 0;
                var types = new[] { FileSaveAsType.CSV, FileSaveAsType.Text, FileSaveAsType.XML, FileSaveAsType.HTMLTable, FileSaveAsType.PDF };
                return Store.SaveAs(dialog.FileName, types[Math.Max(0, dialog.FilterIndex - 1)], true);
            }
        }

        /// <summary>Prints the rows as text lines.</summary>
        public int ShowPrintDialog()
        {
            using (var document = new PrintDocument())
            using (var dialog = new PrintDialog { Document = document })
            {
                if (dialog.ShowDialog(this) != DialogResult.OK) return 0;
                // The rows print as plain lines of DataAsText in a monospaced font, wrapped onto
                // as many pages as the margins need. DataWindow .NET instead prints the
                // DataWindow's own presentation, with its bands, objects and formats.
                var lines = Store.DataAsText("    ", true).Replace("\r", "").Split('\n');
                int next = 0;
                document.PrintPage += (s, e) =>
                {
                    float y = e.MarginBounds.Top;
                    using (var font = new Font(FontFamily.GenericMonospace, 8))
                        while (next < lines.Length && y + font.Height < e.MarginBounds.Bottom)
                        {
                            e.Graphics.DrawString(lines[next++], font, Brushes.Black, e.MarginBounds.Left, y);
                            y += font.Height;
                        }
                    e.HasMorePages = next < lines.Length;
                };
                document.Print();
                return 1;
            }
        }


        public string LibraryList { get => Store.LibraryList; set => Store.LibraryList = value; }

        public string DataWindowObject
        {
            get => Store.DataWindowObject;
            set { Store.DataWindowObject = value; Changed(); }
        }

        public string Syntax => Store.Syntax;
        public bool IsCreated => Store.IsCreated;
        public int RowCount => Store.RowCount;
        public int DeletedCount => Store.DeletedCount;
        public int ModifiedCount => Store.ModifiedCount;

        // ---------------------------------------------------------------- the DataWindow members, on the shown data

        public void Create(string syntax) { Store.Create(syntax); Changed(); }
        public string GetSqlSelect() => Store.GetSqlSelect();
        public void SetSqlSelect(string sql) { Store.SetSqlSelect(sql); Changed(); }
        public void SetTransaction(Transaction transaction) => Store.SetTransaction(transaction);
        public void DbCancel() => Store.DbCancel();
        public void ResetUpdateStatus() { Store.ResetUpdateStatus(); Changed(); }
        public void Reset() { Store.Reset(); Changed(); }
        public short GetColumnNumber() => Store.GetColumnNumber();
        public short GetColumnNumber(string column) => Store.GetColumnNumber(column);
        public GraphicObjectColumn GetColumnObjectByNumber(short column) => Store.GetColumnObjectByNumber(column);
        public int InsertRow(int beforeRow) { var result = Store.InsertRow(beforeRow); Changed(); return result; }

        /// <summary>Clears the selected text in the edit control of the current item; 1.</summary>
        public int Clear()
        {
            if (_grid.EditingControl is TextBoxBase edit) edit.SelectedText = "";
            return 1;
        }
        public bool DeleteRow(int row) { var result = Store.DeleteRow(row); Changed(); return result; }
        public int RowsCopy(int startRow, int endRow, DataBuffer fromBuffer, IDataWindowBase target, int beforeRow, DataBuffer toBuffer) { var result = Store.RowsCopy(startRow, endRow, fromBuffer, target, beforeRow, toBuffer); Changed(); return result; }
        public int RowsMove(int startRow, int endRow, DataBuffer fromBuffer, IDataWindowBase target, int beforeRow, DataBuffer toBuffer) { var result = Store.RowsMove(startRow, endRow, fromBuffer, target, beforeRow, toBuffer); Changed(); return result; }
        public int RowsDiscard(int startRow, int endRow, DataBuffer buffer) { var result = Store.RowsDiscard(startRow, endRow, buffer); Changed(); return result; }
        public int ShareData(IDataWindowBase secondary) { var result = Store.ShareData(secondary); Changed(); return result; }
        public int ShareDataOff() { var result = Store.ShareDataOff(); Changed(); return result; }
        public string GetItemString(int row, string column) => Store.GetItemString(row, column);
        public string GetItemString(int row, short column) => Store.GetItemString(row, column);
        public string GetItemString(int row, string column, DataBuffer buffer, bool original) => Store.GetItemString(row, column, buffer, original);
        public double GetItemDouble(int row, string column) => Store.GetItemDouble(row, column);
        public double GetItemDouble(int row, short column) => Store.GetItemDouble(row, column);
        public double GetItemDouble(int row, string column, DataBuffer buffer, bool original) => Store.GetItemDouble(row, column, buffer, original);
        public decimal GetItemDecimal(int row, string column) => Store.GetItemDecimal(row, column);
        public decimal GetItemDecimal(int row, short column) => Store.GetItemDecimal(row, column);
        public decimal GetItemDecimal(int row, string column, DataBuffer buffer, bool original) => Store.GetItemDecimal(row, column, buffer, original);
        public DateTime GetItemDateTime(int row, string column) => Store.GetItemDateTime(row, column);
        public DateTime GetItemDateTime(int row, short column) => Store.GetItemDateTime(row, column);
        public DateTime GetItemDateTime(int row, string column, DataBuffer buffer, bool original) => Store.GetItemDateTime(row, column, buffer, original);
        public DateTime GetItemDate(int row, string column) => Store.GetItemDate(row, column);
        public DateTime GetItemDate(int row, short column) => Store.GetItemDate(row, column);
        public DateTime GetItemDate(int row, string column, DataBuffer buffer, bool original) => Store.GetItemDate(row, column, buffer, original);
        public DateTime GetItemTime(int row, string column) => Store.GetItemTime(row, column);
        public DateTime GetItemTime(int row, short column) => Store.GetItemTime(row, column);
        public DateTime GetItemTime(int row, string column, DataBuffer buffer, bool original) => Store.GetItemTime(row, column, buffer, original);
        public bool IsItemNull(int row, string column) => Store.IsItemNull(row, column);
        public bool IsItemNull(int row, short column) => Store.IsItemNull(row, column);
        public bool IsItemNull(int row, string column, DataBuffer buffer, bool original) => Store.IsItemNull(row, column, buffer, original);
        public void SetItem(int row, string column, object value) { Store.SetItem(row, column, value); Changed(); }
        public void SetItem(int row, short column, object value) { Store.SetItem(row, column, value); Changed(); }
        public void SetItemString(int row, string column, string value) { Store.SetItemString(row, column, value); Changed(); }
        public void SetItemString(int row, short column, string value) { Store.SetItemString(row, column, value); Changed(); }
        public void SetItemDouble(int row, string column, double value) { Store.SetItemDouble(row, column, value); Changed(); }
        public void SetItemDouble(int row, short column, double value) { Store.SetItemDouble(row, column, value); Changed(); }
        public void SetItemDecimal(int row, string column, decimal value) { Store.SetItemDecimal(row, column, value); Changed(); }
        public void SetItemDecimal(int row, short column, decimal value) { Store.SetItemDecimal(row, column, value); Changed(); }
        public void SetItemDateTime(int row, string column, DateTime value) { Store.SetItemDateTime(row, column, value); Changed(); }
        public void SetItemDateTime(int row, short column, DateTime value) { Store.SetItemDateTime(row, column, value); Changed(); }
        public void SetItemDate(int row, string column, DateTime value) { Store.SetItemDate(row, column, value); Changed(); }
        public void SetItemDate(int row, short column, DateTime value) { Store.SetItemDate(row, column, value); Changed(); }
        public void SetItemSqlDateTime(int row, string column, SqlDateTime value) { Store.SetItemSqlDateTime(row, column, value); Changed(); }
        public void SetItemSqlDateTime(int row, short column, SqlDateTime value) { Store.SetItemSqlDateTime(row, column, value); Changed(); }
        public void SetItemNull(int row, string column) { Store.SetItemNull(row, column); Changed(); }
        public void SetItemNull(int row, short column) { Store.SetItemNull(row, column); Changed(); }
        public RowStatus GetRowStatus(int row, DataBuffer buffer) => Store.GetRowStatus(row, buffer);
        public void SetRowStatus(int row, DataBuffer buffer, RowStatus status) { Store.SetRowStatus(row, buffer, status); Changed(); }
        public ItemStatus GetItemStatus(int row, string column, DataBuffer buffer) => Store.GetItemStatus(row, column, buffer);
        public void SetItemStatus(int row, string column, DataBuffer buffer, ItemStatus status) { Store.SetItemStatus(row, column, buffer, status); Changed(); }
        public void SetFilter(string expression) { Store.SetFilter(expression); Changed(); }
        public int Filter() { var result = Store.Filter(); Changed(); return result; }
        public void SetSort(string sort) { Store.SetSort(sort); Changed(); }
        public string GetSortString() => Store.GetSortString();
        public int Sort() { var result = Store.Sort(); Changed(); return result; }
        public int FindRow(string expression, int startRow, int endRow) => Store.FindRow(expression, startRow, endRow);
        public DataWindowChild GetChild(string name) => Store.GetChild(name);
        public DataWindowFullState GetFullState() => Store.GetFullState();
        public void SetFullState(DataWindowFullState state) { Store.SetFullState(state); Changed(); }
        public int ImportString(string text) { var result = Store.ImportString(text); Changed(); return result; }
        public int ImportString(string text, FileSaveAsType type) { var result = Store.ImportString(text, type); Changed(); return result; }
        public int SaveAs(string fileName, FileSaveAsType type, bool headings) => Store.SaveAs(fileName, type, headings);
    }
}
