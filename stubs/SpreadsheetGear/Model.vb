' Stand-in for SpreadsheetGear: the workbook data model, limited to what DeltaTools calls.
' Rows, columns and sheet indexes are zero-based.
Namespace SpreadsheetGear

    Public Enum FileFormat
        OpenXMLWorkbook = 51
    End Enum

    Public Interface IWorkbookSet
        ReadOnly Property Workbooks As IWorkbooks
    End Interface

    Public Interface IWorkbooks
        Function Add() As IWorkbook
        Default ReadOnly Property Item(name As String) As IWorkbook
    End Interface

    Public Interface IWorkbook
        ReadOnly Property Name As String
        ReadOnly Property WorkbookSet As IWorkbookSet
        ReadOnly Property Worksheets As IWorksheets
        ReadOnly Property ActiveWorksheet As IWorksheet
        Sub SaveAs(filename As String, fileFormat As FileFormat)
        Sub Close()
    End Interface

    Public Interface IWorksheets
        ReadOnly Property Count As Integer
        Function Add() As IWorksheet
        Default ReadOnly Property Item(index As Integer) As IWorksheet
        Default ReadOnly Property Item(name As String) As IWorksheet
    End Interface

    Public Interface ISheet
        Property Name As String
        Sub [Select]()
        Sub Delete()
    End Interface

    Public Interface IWorksheet
        Inherits ISheet
        ReadOnly Property Cells As IRange
        ReadOnly Property UsedRange As IRange
        ReadOnly Property WindowInfo As IWorksheetWindowInfo
    End Interface

    Public Interface IWorksheetWindowInfo
        Property DisplayGridlines As Boolean
        Property DisplayHeadings As Boolean
    End Interface

    ''' <summary>A block of cells. Enumerating it gives its cells; enumerating Rows gives one-row ranges.</summary>
    Public Interface IRange
        Inherits IEnumerable
        Default ReadOnly Property Item(row As Integer, column As Integer) As IRange
        Property Value As Object
        ReadOnly Property Row As Integer
        ReadOnly Property Column As Integer
        ReadOnly Property RowCount As Integer
        ReadOnly Property Rows As IRange
        ReadOnly Property EntireRow As IRange
        ReadOnly Property EntireColumn As IRange
        ReadOnly Property Font As IFont
        Sub AutoFit()
    End Interface

    Public Interface IFont
        Property Bold As Boolean
        Property Size As Double
        Property Color As Color
    End Interface

    Public NotInheritable Class Factory
        Private Sub New()
        End Sub
        ''' <summary>Opens an .xlsx file (or a .csv file: one sheet, one text cell per field) in a new workbook set.</summary>
        Public Shared Function GetWorkbook(filename As String, culture As System.Globalization.CultureInfo) As IWorkbook
            Return WorkbookFiles.Open(filename)
        End Function
    End Class

    Friend Class WorkbookSet
        Implements IWorkbookSet, IWorkbooks
        Friend ReadOnly Books As New List(Of Workbook)
        Friend Active As Workbook
        Private _made As Integer

        Public ReadOnly Property Workbooks As IWorkbooks Implements IWorkbookSet.Workbooks
        Friend Sub New()
            Workbooks = Me
        End Sub
        ''' <summary>Adds a workbook with one sheet and makes it the set's active workbook.</summary>
        Public Function Add() As IWorkbook Implements IWorkbooks.Add
            _made += 1
            Return Attach(New Workbook("Book" & _made, True))
        End Function
        Friend Function Attach(wb As Workbook) As Workbook
            wb.Owner = Me
            Books.Add(wb)
            Active = wb
            Return wb
        End Function
        ''' <summary>An open workbook by name (case-insensitive), or Nothing.</summary>
        Default Public ReadOnly Property Item(name As String) As IWorkbook Implements IWorkbooks.Item
            Get
                Return Books.Find(Function(b) String.Equals(b.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class

    Friend Class Workbook
        Implements IWorkbook, IWorksheets
        Friend ReadOnly Sheets As New List(Of Worksheet)
        Friend Owner As WorkbookSet
        Friend Active As Worksheet
        Private _made As Integer

        Friend Sub New(name As String, withSheet As Boolean)
            Me.Name = name
            Worksheets = Me
            If withSheet Then AddSheet()
        End Sub
        Public ReadOnly Property Name As String Implements IWorkbook.Name
        Public ReadOnly Property Worksheets As IWorksheets Implements IWorkbook.Worksheets
        Public ReadOnly Property WorkbookSet As IWorkbookSet Implements IWorkbook.WorkbookSet
            Get
                Return Owner
            End Get
        End Property
        Public ReadOnly Property ActiveWorksheet As IWorksheet Implements IWorkbook.ActiveWorksheet
            Get
                Return Active
            End Get
        End Property
        ''' <summary>Writes an .xlsx file; the workbook's Name becomes the file name with extension.</summary>
        Public Sub SaveAs(filename As String, fileFormat As FileFormat) Implements IWorkbook.SaveAs
            WorkbookFiles.Save(Me, filename)
            _Name = Path.GetFileName(filename)
        End Sub
        ''' <summary>Takes the workbook out of its set; if it was active, the last one left becomes active.</summary>
        Public Sub Close() Implements IWorkbook.Close
            If Owner Is Nothing Then Return
            Owner.Books.Remove(Me)
            If Owner.Active Is Me Then Owner.Active = Owner.Books.LastOrDefault()
            Owner = Nothing
        End Sub

        Public ReadOnly Property Count As Integer Implements IWorksheets.Count
            Get
                Return Sheets.Count
            End Get
        End Property
        ''' <summary>Appends a sheet under a fresh default name (SheetN); the active sheet stays.</summary>
        Public Function Add() As IWorksheet Implements IWorksheets.Add
            Return AddSheet()
        End Function
        Friend Function AddSheet(Optional name As String = Nothing) As Worksheet
            If name Is Nothing Then
                Do
                    _made += 1
                    name = "Sheet" & _made
                Loop While Item(name) IsNot Nothing
            End If
            Dim ws As New Worksheet(Me)
            ws.Name = name
            Sheets.Add(ws)
            If Active Is Nothing Then Active = ws
            Return ws
        End Function
        Default Public ReadOnly Property Item(index As Integer) As IWorksheet Implements IWorksheets.Item
            Get
                Return Sheets(index)
            End Get
        End Property
        ''' <summary>A sheet by name (case-insensitive), or Nothing.</summary>
        Default Public ReadOnly Property Item(name As String) As IWorksheet Implements IWorksheets.Item
            Get
                Return Sheets.Find(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class

    Friend Module SheetMath
        Friend Const MaxRows As Integer = 1048576, MaxCols As Integer = 16384
        Friend Function Key(r As Integer, c As Integer) As Long
            Return CLng(r) * MaxCols + c
        End Function
        Friend Function Display(v As Object) As String
            If TypeOf v Is Date Then
                Dim d = CDate(v)
                Return d.ToShortDateString() & If(d.TimeOfDay = TimeSpan.Zero, "", " " & d.ToShortTimeString())
            End If
            If TypeOf v Is Boolean Then Return If(CBool(v), "TRUE", "FALSE")
            Return Convert.ToString(v)
        End Function
    End Module

    Friend Class Worksheet
        Implements IWorksheet, IWorksheetWindowInfo
        Friend Book As Workbook
        Private _name As String
        Friend ReadOnly Values As New Dictionary(Of Long, Object)
        ' Font settings per cell and per row: {Bold, Size, Color}, Nothing where not set.
        Friend ReadOnly CellFmt As New Dictionary(Of Long, Object())
        Friend ReadOnly RowFmt As New Dictionary(Of Integer, Object())
        Friend ReadOnly AutoFitCols As New HashSet(Of Integer)
        ''' <summary>Bumped on every change of content or look; the view compares it.</summary>
        Friend Version As Integer

        Friend Sub New(book As Workbook)
            Me.Book = book
            WindowInfo = Me
        End Sub
        Public ReadOnly Property WindowInfo As IWorksheetWindowInfo Implements IWorksheet.WindowInfo
        ''' <summary>Setting a name that another sheet of the workbook has (or an invalid one) throws.</summary>
        Public Property Name As String Implements ISheet.Name
            Get
                Return _name
            End Get
            Set(value As String)
                Dim other = If(Book Is Nothing, Nothing, Book.Item(value))
                If String.IsNullOrEmpty(value) OrElse value.Length > 31 OrElse value.IndexOfAny("[]:*?/\".ToCharArray()) >= 0 OrElse
                    (other IsNot Nothing AndAlso other IsNot Me) Then Throw New ArgumentException("Invalid or duplicate sheet name '" & value & "'.")
                _name = value
                Version += 1
            End Set
        End Property
        ''' <summary>Makes this sheet its workbook's ActiveWorksheet.</summary>
        Public Sub [Select]() Implements ISheet.Select
            If Book IsNot Nothing Then Book.Active = Me
        End Sub
        Public Sub Delete() Implements ISheet.Delete
            If Book Is Nothing Then Return
            If Book.Sheets.Count = 1 Then Throw New InvalidOperationException("A workbook keeps at least one sheet.")
            Dim i = Book.Sheets.IndexOf(Me)
            Book.Sheets.RemoveAt(i)
            If Book.Active Is Me Then Book.Active = Book.Sheets(Math.Min(i, Book.Sheets.Count - 1))
            Book = Nothing
        End Sub
        Public ReadOnly Property Cells As IRange Implements IWorksheet.Cells
            Get
                Return New Range(Me, 0, 0, MaxRows, MaxCols)
            End Get
        End Property
        ''' <summary>From row 0, column 0 to the last row and column holding a value (A1 alone when empty).</summary>
        Public ReadOnly Property UsedRange As IRange Implements IWorksheet.UsedRange
            Get
                Dim b = Bounds()
                Return New Range(Me, 0, 0, Math.Max(b.Y, 0) + 1, Math.Max(b.X, 0) + 1)
            End Get
        End Property
        ' X = last column, Y = last row holding a value; -1 when the sheet is empty.
        Friend Function Bounds() As Point
            Dim p As New Point(-1, -1)
            For Each k In Values.Keys
                p.Y = Math.Max(p.Y, CInt(k \ MaxCols))
                p.X = Math.Max(p.X, CInt(k Mod MaxCols))
            Next
            Return p
        End Function
        Public Property DisplayGridlines As Boolean = True Implements IWorksheetWindowInfo.DisplayGridlines
        Public Property DisplayHeadings As Boolean = True Implements IWorksheetWindowInfo.DisplayHeadings

        Friend Function GetValue(r As Integer, c As Integer) As Object
            Dim v As Object = Nothing
            Values.TryGetValue(Key(r, c), v)
            Return v
        End Function
        ''' <summary>Keeps the value as given; Nothing, DBNull and "" empty the cell.</summary>
        Friend Sub SetValue(r As Integer, c As Integer, v As Object)
            If v Is Nothing OrElse TypeOf v Is DBNull OrElse "".Equals(v) Then Values.Remove(Key(r, c)) Else Values(Key(r, c)) = v
            Version += 1
        End Sub
        ''' <summary>The font in effect for a cell: its own setting, else its row's, else the default.</summary>
        Friend Function FontAt(r As Integer, c As Integer) As Object()
            Dim f() As Object = {False, 11.0, Color.Black}, cf As Object() = Nothing, rf As Object() = Nothing
            CellFmt.TryGetValue(Key(r, c), cf)
            RowFmt.TryGetValue(r, rf)
            For k = 0 To 2
                If rf IsNot Nothing AndAlso rf(k) IsNot Nothing Then f(k) = rf(k)
                If cf IsNot Nothing AndAlso cf(k) IsNot Nothing Then f(k) = cf(k)
            Next
            Return f
        End Function
        ''' <summary>Widths in characters of the autofitted columns that hold text.</summary>
        Friend Function Widths() As Dictionary(Of Integer, Double)
            Dim w As New Dictionary(Of Integer, Double)
            For Each kv In Values
                Dim r = CInt(kv.Key \ MaxCols), c = CInt(kv.Key Mod MaxCols), old As Double = 0
                If Not AutoFitCols.Contains(c) Then Continue For
                Dim f = FontAt(r, c)
                w.TryGetValue(c, old)
                w(c) = Math.Min(255, Math.Max(old, Display(kv.Value).Length * CDbl(f(1)) / 11 * If(CBool(f(0)), 1.1, 1) + 1.5))
            Next
            Return w
        End Function
    End Class

    ''' <summary>A block of cells; as its own Font, reading gives the top-left cell's font and writing sets the block's.</summary>
    Friend Class Range
        Implements IRange, IFont
        Friend ReadOnly Sheet As Worksheet, CC As Integer
        Private ReadOnly _byRows As Boolean

        Friend Sub New(sheet As Worksheet, r As Integer, c As Integer, rc As Integer, cc As Integer, Optional byRows As Boolean = False)
            If r < 0 OrElse c < 0 OrElse r + rc > MaxRows OrElse c + cc > MaxCols Then Throw New ArgumentOutOfRangeException("row/column")
            Me.Sheet = sheet : Row = r : Column = c : RowCount = rc : Me.CC = cc : _byRows = byRows : Font = Me
        End Sub
        Public ReadOnly Property Font As IFont Implements IRange.Font
        Public ReadOnly Property Row As Integer Implements IRange.Row
        Public ReadOnly Property Column As Integer Implements IRange.Column
        Public ReadOnly Property RowCount As Integer Implements IRange.RowCount
        ''' <summary>The cell at (row, column) counted from this range's top-left cell.</summary>
        Default Public ReadOnly Property Item(row As Integer, column As Integer) As IRange Implements IRange.Item
            Get
                Return New Range(Sheet, Me.Row + row, Me.Column + column, 1, 1)
            End Get
        End Property
        ''' <summary>Get: the top-left cell's value, Nothing when empty. Set: every cell of the range.</summary>
        Public Property Value As Object Implements IRange.Value
            Get
                Return Sheet.GetValue(Row, Column)
            End Get
            Set(v As Object)
                For r = Row To Row + RowCount - 1
                    For c = Column To Column + CC - 1 : Sheet.SetValue(r, c, v) : Next
                Next
            End Set
        End Property
        ''' <summary>The same block; enumerating it gives one range per row.</summary>
        Public ReadOnly Property Rows As IRange Implements IRange.Rows
            Get
                Return New Range(Sheet, Row, Column, RowCount, CC, True)
            End Get
        End Property
        Public ReadOnly Property EntireRow As IRange Implements IRange.EntireRow
            Get
                Return New Range(Sheet, Row, 0, RowCount, MaxCols)
            End Get
        End Property
        Public ReadOnly Property EntireColumn As IRange Implements IRange.EntireColumn
            Get
                Return New Range(Sheet, 0, Column, MaxRows, CC)
            End Get
        End Property
        Public Property Bold As Boolean Implements IFont.Bold
            Get
                Return CBool(Sheet.FontAt(Row, Column)(0))
            End Get
            Set(value As Boolean)
                SetFont(0, value)
            End Set
        End Property
        Public Property Size As Double Implements IFont.Size
            Get
                Return CDbl(Sheet.FontAt(Row, Column)(1))
            End Get
            Set(value As Double)
                SetFont(1, value)
            End Set
        End Property
        Public Property Color As Color Implements IFont.Color
            Get
                Return CType(Sheet.FontAt(Row, Column)(2), Color)
            End Get
            Set(value As Color)
                SetFont(2, value)
            End Set
        End Property
        ''' <summary>Fits the range's columns to their text (on whole rows: nothing). The width is measured
        ''' when the sheet is shown or saved, so fitting after every write stays cheap.</summary>
        Public Sub AutoFit() Implements IRange.AutoFit
            If CC = MaxCols AndAlso RowCount < MaxRows Then Return
            For c = Column To Column + CC - 1 : Sheet.AutoFitCols.Add(c) : Next
            Sheet.Version += 1
        End Sub
        ''' <summary>Sets font property k (0 Bold, 1 Size, 2 Color): on whole rows as a row setting that
        ''' replaces their cells' own, otherwise on each cell.</summary>
        Friend Sub SetFont(k As Integer, v As Object)
            If CC = MaxCols Then
                For Each kv In Sheet.CellFmt
                    Dim r = kv.Key \ MaxCols
                    If r >= Row AndAlso r < Row + RowCount Then kv.Value(k) = Nothing
                Next
                For r = Row To Row + RowCount - 1 : Fmt(Sheet.RowFmt, r)(k) = v : Next
            Else
                For r = Row To Row + RowCount - 1
                    For c = Column To Column + CC - 1 : Fmt(Sheet.CellFmt, Key(r, c))(k) = v : Next
                Next
            End If
            Sheet.Version += 1
        End Sub
        Private Shared Function Fmt(Of TK)(d As Dictionary(Of TK, Object()), key As TK) As Object()
            Dim f As Object() = Nothing
            If Not d.TryGetValue(key, f) Then f = New Object(2) {} : d(key) = f
            Return f
        End Function
        Public Iterator Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            For r = Row To Row + RowCount - 1
                If _byRows Then
                    Yield New Range(Sheet, r, Column, 1, CC)
                Else
                    For c = Column To Column + CC - 1 : Yield New Range(Sheet, r, c, 1, 1) : Next
                End If
            Next
        End Function
    End Class

End Namespace
