' Stand-in for SpreadsheetGear: the WinForms WorkbookView control and its event types. The view
' shows the active sheet of its active workbook in a DataGridView (grid row i = sheet row i, grid
' column j = sheet column j) above a TabControl with one tab per sheet.
Namespace SpreadsheetGear.Windows.Forms

    Public Class RangeSelectionChangedEventArgs
        Inherits EventArgs
        Public Sub New(rangeSelection As IRange)
            Me.RangeSelection = rangeSelection
        End Sub
        ''' <summary>The selected block of the shown sheet.</summary>
        Public ReadOnly Property RangeSelection As IRange
    End Class

    Public Class ActiveTabChangedEventArgs
        Inherits EventArgs
        Public Sub New(sheet As ISheet)
            Me.Sheet = sheet
        End Sub
        Public ReadOnly Property Sheet As ISheet
    End Class

    Public Class WorkbookView
        Inherits UserControl

        Private Shared ReadOnly Fonts As New Dictionary(Of String, Font)
        Private ReadOnly _grid As New SheetGrid()
        Private ReadOnly _tabs As New TabControl()
        Private ReadOnly _sync As New Object()
        Private _set As New WorkbookSet()
        Private _depth As Integer, _shown As Worksheet, _shownVersion As Integer

        Public Event RangeSelectionChanged As EventHandler(Of RangeSelectionChangedEventArgs)
        Public Event ActiveTabChanged As EventHandler(Of ActiveTabChangedEventArgs)

        ''' <summary>Designer state from the form's .resx; kept as given.</summary>
        Public Property WorkbookSetState As String

        ''' <summary>A new view holds a blank workbook (one sheet) in a workbook set of its own.</summary>
        Public Sub New()
            _grid.Dock = DockStyle.Fill
            _grid.ReadOnly = True
            _grid.AllowUserToAddRows = False
            _grid.AllowUserToResizeRows = False
            _grid.RowHeadersWidth = 56
            _tabs.Dock = DockStyle.Bottom
            _tabs.Height = 24
            Controls.Add(_grid)
            Controls.Add(_tabs)
            AddHandler _grid.SelectionChanged, Sub(o, e) ReportSelection()
            _grid.AfterBatch = AddressOf ReportSelection
            ' Mono's DataGridView tells of cells selected or cleared by code only through CellStateChanged.
            If Type.GetType("Mono.Runtime") IsNot Nothing Then AddHandler _grid.CellStateChanged, AddressOf OnCellState
            AddHandler _tabs.SelectedIndexChanged, AddressOf OnTab
            _set.Add()
            ShowActive(True)
        End Sub

        ''' <summary>Get: the active workbook of the view's set. Set: any open workbook; its set becomes the view's.</summary>
        Public Property ActiveWorkbook As IWorkbook
            Get
                Return _set.Active
            End Get
            Set(value As IWorkbook)
                Dim wb = DirectCast(value, Workbook)
                If wb.Owner Is Nothing Then Throw New InvalidOperationException("The workbook is closed.")
                _set = wb.Owner
                _set.Active = wb
                ShowActive(True)
            End Set
        End Property
        Public ReadOnly Property ActiveWorkbookSet As IWorkbookSet
            Get
                Return _set
            End Get
        End Property
        Public ReadOnly Property ActiveWorksheet As IWorksheet
            Get
                Return If(_set.Active Is Nothing, Nothing, _set.Active.Active)
            End Get
        End Property

        ''' <summary>Re-entrant: calls nest, and each needs its ReleaseLock.</summary>
        Public Sub GetLock()
            System.Threading.Monitor.Enter(_sync)
            _depth += 1
        End Sub
        ''' <summary>Releasing the outermost lock refreshes the view.</summary>
        Public Sub ReleaseLock()
            If Not System.Threading.Monitor.IsEntered(_sync) Then Throw New System.Threading.SynchronizationLockException("ReleaseLock without GetLock.")
            _depth -= 1
            Dim outermost = _depth = 0
            System.Threading.Monitor.Exit(_sync)
            If outermost Then ShowActive(False)
        End Sub

        ''' <summary>Brings tabs and grid up to date. Raises no event, and keeps the selection while the
        ''' shown sheet stays the same.</summary>
        Private Sub ShowActive(force As Boolean)
            If _grid.IsDisposed OrElse (_depth > 0 AndAlso Not force) Then Return
            If _grid.IsHandleCreated AndAlso _grid.InvokeRequired Then
                _grid.BeginInvoke(New MethodInvoker(Sub() ShowActive(force)))
                Return
            End If
            Dim wb = _set.Active, sh = If(wb Is Nothing, Nothing, wb.Active)
            _grid.Quiet += 1
            Try
                Dim names = If(wb Is Nothing, New List(Of String), wb.Sheets.ConvertAll(Function(s) s.Name))
                If Not names.SequenceEqual(From t As TabPage In _tabs.TabPages Select t.Text) Then
                    _tabs.TabPages.Clear()
                    For Each n In names : _tabs.TabPages.Add(n) : Next
                End If
                If sh IsNot Nothing Then
                    _tabs.SelectedIndex = wb.Sheets.IndexOf(sh)
                    _grid.CellBorderStyle = If(sh.DisplayGridlines, DataGridViewCellBorderStyle.Single, DataGridViewCellBorderStyle.None)
                    _grid.RowHeadersVisible = sh.DisplayHeadings
                    _grid.ColumnHeadersVisible = sh.DisplayHeadings
                End If
                If sh IsNot _shown OrElse (sh IsNot Nothing AndAlso sh.Version <> _shownVersion) Then Fill(sh)
            Finally
                _grid.Quiet -= 1
            End Try
        End Sub

        Private Sub Fill(sh As Worksheet)
            Dim sel As New List(Of Point), cur = _grid.CurrentCellAddress
            If sh Is _shown Then
                For Each cell As DataGridViewCell In _grid.SelectedCells : sel.Add(New Point(cell.ColumnIndex, cell.RowIndex)) : Next
            Else
                _grid.LastSelection = ""
                cur = New Point(-1, -1)
            End If
            _shown = sh
            _grid.Rows.Clear()
            If sh Is Nothing Then Return
            _shownVersion = sh.Version
            Dim b = sh.Bounds(), widths = sh.Widths()
            _grid.ColumnCount = Math.Max(b.X + 1, 26)
            For c = 0 To _grid.ColumnCount - 1
                Dim col = _grid.Columns(c), w As Double
                col.HeaderText = If(c >= 26, ChrW(64 + c \ 26), "") & ChrW(65 + c Mod 26)
                col.SortMode = DataGridViewColumnSortMode.NotSortable
                col.Width = If(widths.TryGetValue(c, w), CInt(w * 7 + 5), 64)
            Next
            ' Rows are filled detached and added at once: filling a live grid is very slow on Mono.
            Dim rows(Math.Max(b.Y + 11, 30) - 1) As DataGridViewRow
            For r = 0 To rows.Length - 1
                rows(r) = New DataGridViewRow()
                rows(r).CreateCells(_grid)
                rows(r).HeaderCell.Value = (r + 1).ToString()
            Next
            For Each kv In sh.Values
                Dim r = CInt(kv.Key \ MaxCols), c = CInt(kv.Key Mod MaxCols)
                Dim cell = rows(r).Cells(c), f = sh.FontAt(r, c)
                cell.Value = Display(kv.Value)
                cell.Style.Font = GetFont(CBool(f(0)), CDbl(f(1)))
                cell.Style.ForeColor = CType(f(2), Color)
                If Not TypeOf kv.Value Is String Then cell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            Next
            _grid.Rows.AddRange(rows)
            If cur.X >= 0 AndAlso cur.X < _grid.ColumnCount AndAlso cur.Y >= 0 AndAlso cur.Y < rows.Length Then _grid.CurrentCell = _grid(cur.X, cur.Y)
            _grid.ClearSelection()
            For Each p In sel
                If p.X < _grid.ColumnCount AndAlso p.Y < rows.Length Then _grid(p.X, p.Y).Selected = True
            Next
        End Sub

        Private Function GetFont(bold As Boolean, size As Double) As Font
            If Not bold AndAlso size = 11 Then Return Nothing
            SyncLock Fonts
                Dim key = bold & "/" & size
                If Not Fonts.ContainsKey(key) Then Fonts(key) = New Font(_grid.Font.FontFamily, CSng(Math.Max(size, 1) * 0.75), If(bold, FontStyle.Bold, FontStyle.Regular))
                Return Fonts(key)
            End SyncLock
        End Function

        Private Sub OnCellState(sender As Object, e As DataGridViewCellStateChangedEventArgs)
            If e.StateChanged <> DataGridViewElementStates.Selected Then Return
            If e.Cell.Selected Then
                ReportSelection()
            ElseIf _grid.SelectedCells.Count = 0 Then
                _grid.LastSelection = ""
            End If
        End Sub

        ''' <summary>The user selected cells: raise RangeSelectionChanged with the selected block, once per
        ''' mouse or key action, and not when nothing is selected.</summary>
        Private Sub ReportSelection()
            If _grid.Quiet > 0 OrElse _shown Is Nothing Then Return
            If _grid.Batch > 0 Then _grid.Pending = True : Return
            If _grid.SelectedCells.Count = 0 Then _grid.LastSelection = "" : Return
            Dim r0 = Integer.MaxValue, c0 = Integer.MaxValue, r1 = -1, c1 = -1
            For Each cell As DataGridViewCell In _grid.SelectedCells
                r0 = Math.Min(r0, cell.RowIndex) : r1 = Math.Max(r1, cell.RowIndex)
                c0 = Math.Min(c0, cell.ColumnIndex) : c1 = Math.Max(c1, cell.ColumnIndex)
            Next
            Dim signature = String.Join(",", r0, c0, r1, c1, _grid.SelectedCells.Count)
            If signature = _grid.LastSelection Then Return
            _grid.LastSelection = signature
            RaiseEvent RangeSelectionChanged(Me, New RangeSelectionChangedEventArgs(New Range(_shown, r0, c0, r1 - r0 + 1, c1 - c0 + 1)))
        End Sub

        ''' <summary>The user picked a sheet tab: make that sheet active, show it, raise ActiveTabChanged.</summary>
        Private Sub OnTab(sender As Object, e As EventArgs)
            Dim wb = _set.Active, i = _tabs.SelectedIndex
            If _grid.Quiet > 0 OrElse wb Is Nothing OrElse i < 0 OrElse i >= wb.Sheets.Count Then Return
            wb.Sheets(i).Select()
            ShowActive(True)
            RaiseEvent ActiveTabChanged(Me, New ActiveTabChangedEventArgs(wb.Sheets(i)))
        End Sub

        ''' <summary>A DataGridView that keeps quiet about the first cell it selects by itself when it
        ''' appears, and tells of a mouse or key action once, when it is over (Mono changes the selection
        ''' cell by cell, the new cell before the old one is cleared).</summary>
        Private Class SheetGrid
            Inherits DataGridView
            Friend Quiet As Integer, Batch As Integer, Pending As Boolean, AfterBatch As Action
            ''' <summary>The block last reported, so that a change told twice raises one event.</summary>
            Friend LastSelection As String = ""

            Protected Overrides Sub OnHandleCreated(e As EventArgs)
                Silently(Sub() MyBase.OnHandleCreated(e))
            End Sub
            Protected Overrides Sub OnBindingContextChanged(e As EventArgs)
                Silently(Sub() MyBase.OnBindingContextChanged(e))
            End Sub
            Protected Overrides Sub OnVisibleChanged(e As EventArgs)
                Silently(Sub() MyBase.OnVisibleChanged(e))
            End Sub
            Private Sub Silently(a As Action)
                Dim before = SelectedCells.Count
                Quiet += 1
                Try
                    a()
                    If before = 0 Then ClearSelection()
                    LastSelection = ""
                Finally
                    Quiet -= 1
                End Try
            End Sub

            Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
                InBatch(Sub() MyBase.OnMouseDown(e))
            End Sub
            Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
                InBatch(Sub() MyBase.OnMouseMove(e))
            End Sub
            Protected Overrides Function ProcessDataGridViewKey(e As KeyEventArgs) As Boolean
                Dim r As Boolean
                InBatch(Sub() r = MyBase.ProcessDataGridViewKey(e))
                Return r
            End Function
            Private Sub InBatch(a As Action)
                Batch += 1
                Try
                    a()
                Finally
                    Batch -= 1
                    If Batch = 0 AndAlso Pending Then
                        Pending = False
                        AfterBatch()
                    End If
                End Try
            End Sub
        End Class

    End Class

End Namespace
