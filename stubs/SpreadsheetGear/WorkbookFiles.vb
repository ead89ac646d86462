' Stand-in for SpreadsheetGear: workbook files (.xlsx written and read through ClosedXML; .csv read).
' Text stays text both ways; numbers come back as Double, dates as Date.
Namespace SpreadsheetGear

    ''' <summary>
    ''' Reads a workbook from an .xlsx through ClosedXML, copying each sheet's values, row fonts and
    ''' cell fonts, or from a .csv as one sheet of text. It then attaches the workbook to a new
    ''' WorkbookSet. Save writes every sheet back as .xlsx bytes under any file name.
    ''' </summary>
    Friend Module WorkbookFiles

        Friend Function Open(filename As String) As Workbook
            Dim wb As New Workbook(Path.GetFileName(filename), False)
            If Path.GetExtension(filename).Equals(".csv", StringComparison.OrdinalIgnoreCase) Then
                Dim name = String.Concat(Path.GetFileNameWithoutExtension(filename).Split("[]:*?/\".ToCharArray()))
                ReadCsv(wb.AddSheet(If(name.Length = 0, Nothing, Left(name, 31))), filename)
            Else
                Using fs As New FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), x As New XLWorkbook(fs)
                    For Each xs In x.Worksheets
                        Dim ws = wb.AddSheet(xs.Name)
                        ReadSheet(xs, ws)
                        If xs.TabActive Then wb.Active = ws
                    Next
                End Using
            End If
            If wb.Sheets.Count = 0 Then wb.AddSheet()
            Call New WorkbookSet().Attach(wb)
            Return wb
        End Function

        Private Sub ReadSheet(xs As IXLWorksheet, ws As Worksheet)
            ws.DisplayGridlines = xs.ShowGridLines
            ws.DisplayHeadings = xs.ShowRowColHeaders
            For Each xr In xs.Rows()
                Dim f = ReadFont(xr.Style.Font, False)
                If f IsNot Nothing Then ws.RowFmt(xr.RowNumber() - 1) = f
            Next
            For Each cell In xs.CellsUsed(XLCellsUsedOptions.All)
                Dim k = Key(cell.Address.RowNumber - 1, cell.Address.ColumnNumber - 1)
                Dim v = ReadValue(cell)
                If v IsNot Nothing Then ws.Values(k) = v
                ws.CellFmt(k) = ReadFont(cell.Style.Font, True)
            Next
        End Sub

        Private Function ReadValue(cell As IXLCell) As Object
            Try
                Select Case cell.DataType
                    Case XLDataType.Text
                        Dim s = cell.GetString()
                        Return If(s.Length = 0, Nothing, s)
                    Case XLDataType.Number : Return cell.GetDouble()
                    Case XLDataType.DateTime : Return cell.GetDateTime()
                    Case XLDataType.Boolean : Return cell.GetBoolean()
                    Case XLDataType.TimeSpan : Return cell.GetTimeSpan()
                End Select
            Catch ex As Exception
                ' A formula that ClosedXML cannot evaluate: keep the value Excel saved with it.
                If Not String.IsNullOrEmpty(Convert.ToString(cell.CachedValue)) Then Return cell.CachedValue
            End Try
            Return Nothing
        End Function

        ''' <summary>A cell's font in full (all), or only what differs from the defaults; Nothing when that is empty.</summary>
        Private Function ReadFont(xf As IXLFont, all As Boolean) As Object()
            Dim c = Color.Black
            If xf.FontColor.ColorType = XLColorType.Color Then c = KnownOrPlain(xf.FontColor.Color)
            Dim f() As Object = {If(all OrElse xf.Bold, CType(xf.Bold, Object), Nothing),
                                 If(all OrElse xf.FontSize <> 11, CType(xf.FontSize, Object), Nothing),
                                 If(all OrElse c.ToArgb() <> Color.Black.ToArgb(), CType(c, Object), Nothing)}
            Return If(all OrElse f.Any(Function(x) x IsNot Nothing), f, Nothing)
        End Function

        ''' <summary>Gives back a named colour (Color.Gold, ...) for its ARGB value so that = comparisons hold.</summary>
        Private Function KnownOrPlain(c As Color) As Color
            For Each k As KnownColor In [Enum].GetValues(GetType(KnownColor))
                Dim kc = Color.FromKnownColor(k)
                If Not kc.IsSystemColor AndAlso kc.ToArgb() = c.ToArgb() Then Return kc
            Next
            Return Color.FromArgb(c.ToArgb())
        End Function

        Friend Sub Save(wb As Workbook, filename As String)
            Using x As New XLWorkbook()
                For Each ws In wb.Sheets
                    Dim xs = x.Worksheets.Add(ws.Name)
                    xs.ShowGridLines = ws.DisplayGridlines
                    xs.ShowRowColHeaders = ws.DisplayHeadings
                    For Each kv In ws.Widths() : xs.Column(kv.Key + 1).Width = kv.Value : Next
                    For Each kv In ws.RowFmt : WriteFont(xs.Row(kv.Key + 1).Style.Font, kv.Value) : Next
                    For Each k In ws.Values.Keys.Union(ws.CellFmt.Keys).ToList()
                        Dim r = CInt(k \ MaxCols), c = CInt(k Mod MaxCols)
                        Dim cell = xs.Cell(r + 1, c + 1)
                        WriteValue(cell, ws.GetValue(r, c))
                        WriteFont(cell.Style.Font, ws.FontAt(r, c))
                    Next
                Next
                x.Worksheet(wb.Sheets.IndexOf(wb.Active) + 1).SetTabActive()
                ' Saved through a stream: ClosedXML would refuse a file name not ending in .xlsx.
                Using ms As New MemoryStream()
                    x.SaveAs(ms)
                    File.WriteAllBytes(filename, ms.ToArray())
                End Using
            End Using
        End Sub

        Private Sub WriteValue(cell As IXLCell, v As Object)
            If v Is Nothing Then Return
            Select Case Type.GetTypeCode(v.GetType())
                Case TypeCode.String, TypeCode.Char
                    cell.SetValue(CStr(v))
                    cell.DataType = XLDataType.Text
                Case TypeCode.DateTime : cell.SetValue(CDate(v))
                Case TypeCode.Boolean : cell.SetValue(CBool(v))
                Case TypeCode.SByte To TypeCode.Decimal : cell.SetValue(Convert.ToDouble(v))
                Case Else
                    If TypeOf v Is TimeSpan Then
                        cell.SetValue(CType(v, TimeSpan))
                    Else
                        cell.SetValue(v.ToString())
                        cell.DataType = XLDataType.Text
                    End If
            End Select
        End Sub

        Private Sub WriteFont(xf As IXLFont, f As Object())
            If f(0) IsNot Nothing Then xf.Bold = CBool(f(0))
            If f(1) IsNot Nothing Then xf.FontSize = CDbl(f(1))
            If f(2) IsNot Nothing Then xf.FontColor = XLColor.FromColor(CType(f(2), Color))
        End Sub

        ''' <summary>One row per line, one text cell per comma-separated field.</summary>
        Private Sub ReadCsv(ws As Worksheet, filename As String)
            Dim lines = File.ReadAllLines(filename)
            For r = 0 To lines.Length - 1
                ' Each line is split at every comma and each field is kept as text. Quoted fields
                ' and numbers get no special handling, unlike SpreadsheetGear, which opens CSV
                ' files as Excel does.
                Dim fields = lines(r).Split(","c)
                For c = 0 To fields.Length - 1 : ws.SetValue(r, c, fields(c)) : Next
            Next
        End Sub

    End Module

End Namespace
