' Shows a comparison workbook in a spreadsheet view and uses its rows to select and zoom to
' elements in Revit. The workbook is loaded at form load from SharedParams.XLSPath, or later from
' a file the user picks. Each load fills the btnSheets drop-down with one button per worksheet,
' and clicking a button activates the worksheet with that name. Selecting rows while RibbonButton3
' is checked reads element ids from column 0 and passes them to SelectGoed. SelectGoed opens one
' of the two compared models, whose paths are kept in SharedParams.compFile1 and compFile2, and
' selects the elements there. Other ribbon actions save the workbook, remap the model paths,
' duplicate the active view or make structural categories semi-transparent.
Imports System.Windows.Forms
Imports Autodesk.Revit
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports SpreadsheetGear

Public Class frmSelector
    ''' <summary>
    ''' Shared so that the Shared SelectGoed overloads can reach it; it is set in frmSelector_Load,
    ''' so it is Nothing until the form has loaded.
    ''' </summary>
    Public Shared Rvtapp As UIApplication
    Public Shared CurrRow As Integer
    Public Shared CurrCol As Integer
    Public Shared currRange As IRange
    Public Shared ActiveSheetName As String

    Private Sub frmSelector_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The Revit application is taken from one of two command classes, depending on which
        ' command opened the form.
        If SharedParams.LaunchedLocal Then
            Rvtapp = c_cmdChangeManager.gvlf.globalapp
            ' Show Spreadsheetview
            WorkbookView1.Visible = True
        Else
            Rvtapp = c_cmdObjectSelector.gvlf.globalapp
        End If

        ' Pre-fills the open dialog with the last path saved through RibbonButton2.
        Me.OpenFileDialog1.FileName = SharedParams.LastSave
        Me.WorkbookView1.GetLock()
        ' Any failure, such as a missing or unreadable XLSPath file, is swallowed, so the form
        ' opens with an empty view or a partly filled sheet list.
        Try
            SetActiveWorkbook(WorkbookView1, SharedParams.XLSPath) ' Open geladen file1.
            Dim activeWorkbook As IWorkbook = Me.WorkbookView1.ActiveWorkbook

            For index = 0 To activeWorkbook.Worksheets.Count - 1
                Dim subitem As New RibbonButton(activeWorkbook.Worksheets(index).Name)
                Me.btnSheets.DropDownItems.Add(subitem)
                AddHandler subitem.Click, AddressOf btnSheetClick


            Next
        Catch ex As Exception
        End Try
        Me.WorkbookView1.ReleaseLock()

    End Sub

    Private Sub WorkbookView1_ActiveTabChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.ActiveTabChangedEventArgs) Handles WorkbookView1.ActiveTabChanged
        ' Stored here but not read by the other code in this file.
        ActiveSheetName = e.Sheet.Name
    End Sub

    Public Sub DuplicateView()
        Dim uidoc As UIDocument = Rvtapp.ActiveUIDocument
        Dim doc As Document = uidoc.Document
        Dim viewP As Autodesk.Revit.DB.View = Nothing

        viewP = uidoc.ActiveView

        ' Makes up to four dependent copies of the active view per call; each pass is skipped if
        ' duplication is not allowed. Duplicating changes the model, so it runs in a transaction.
        Dim DupTrans As Transaction = New Transaction(doc, "Duplicate Views")
        DupTrans.Start()
        ' Each pass duplicates viewP again, not the copy made by the previous pass.
        For iDup = 1 To 4
            If viewP.CanViewBeDuplicated(ViewDuplicateOption.AsDependent) Then
                viewP.Duplicate(ViewDuplicateOption.AsDependent)
            End If
        Next
        DupTrans.Commit()

    End Sub

    Public Sub setCatVis()
        Dim uidoc As UIDocument = Rvtapp.ActiveUIDocument
        Dim doc As Document = uidoc.Document

        Dim overrideTransparancy As OverrideGraphicSettings = New OverrideGraphicSettings()
        ' A value of 50 means half-transparent surfaces, in a range from 0 (opaque) to 100.
        overrideTransparancy.SetSurfaceTransparency(50)
        ' Categories are looked up by their English display names, and all five overrides are
        ' applied in a single transaction.
        Dim catWalls As Category = doc.Settings.Categories("Walls")
        Dim catFloors As Category = doc.Settings.Categories("Floors")
        Dim catStructCol As Category = doc.Settings.Categories("Structural Columns")
        Dim catCol As Category = doc.Settings.Categories("Columns")
        Dim catStructStrt As Category = doc.Settings.Categories("Structural Framing")
        Dim VisTrans As Transaction = New Transaction(doc, "Category Transparency")
        VisTrans.Start()
        doc.ActiveView.SetCategoryOverrides(catWalls.Id, overrideTransparancy)
        doc.ActiveView.SetCategoryOverrides(catFloors.Id, overrideTransparancy)
        doc.ActiveView.SetCategoryOverrides(catStructCol.Id, overrideTransparancy)
        doc.ActiveView.SetCategoryOverrides(catCol.Id, overrideTransparancy)
        doc.ActiveView.SetCategoryOverrides(catStructStrt.Id, overrideTransparancy)
        VisTrans.Commit()
    End Sub

    Public Shared Sub SelectGoed(ByVal elementId As Integer, ByVal strChange As String)
        Dim uidoc As UIDocument = Rvtapp.ActiveUIDocument
        ' Rows from a Deleted or Modified sheet carry this exact text, so they are looked up in
        ' compFile2; every other text, including Nothing, uses compFile1.
        If strChange = "Removed Element, not present in this version" Then
            uidoc = Rvtapp.OpenAndActivateDocument(SharedParams.compFile2)
        Else
            uidoc = Rvtapp.OpenAndActivateDocument(SharedParams.compFile1)
        End If

        Dim IDE As ElementId = New ElementId(elementId) 'id maken van element 
        Dim coll As List(Of ElementId) = New List(Of ElementId) 'lijst van elementids

        coll.Add(IDE) 'obj toevoegen

        ' An id that does not exist in the opened model makes the selection or ShowElements throw,
        ' which is reported to the user instead of failing.
        Try 'proberen of het element in dit document geselecteerd kan worden
            uidoc.Selection.SetElementIds(coll) 'selecteren element in huidige file
            uidoc.ShowElements(IDE)
        Catch ex As Exception 'geef bericht aan gebruiker als het element niet geselecteerd kan worden
            MsgBox("Could not locate the element in the current model.", MsgBoxStyle.Information, "Delta Tools")
        End Try

    End Sub

    ''' <summary>
    ''' Overload for multi-row selections: it always uses compFile1, whatever sheet the rows came
    ''' from, and does not zoom to the elements.
    ''' </summary>
    Public Shared Sub SelectGoed(ByVal elementIds() As Integer)
        Dim uidoc As UIDocument = Rvtapp.ActiveUIDocument
        Dim SelTrans As Transaction = Nothing
        uidoc = Rvtapp.OpenAndActivateDocument(SharedParams.compFile1)
        SelTrans = New Transaction(uidoc.Document, "Delta Selection Tool")
        SelTrans.Start()

        Dim coll As List(Of ElementId) = New List(Of ElementId) 'lijst van elementids
        For Each obj As Integer In elementIds
            Dim IDE As ElementId = New ElementId(obj) 'id maken van element 
            coll.Add(IDE) 'obj toevoegen
        Next

        Try 'proberen of het element in dit document geselecteerd kan worden
            uidoc.Selection.SetElementIds(coll) 'selecteren element in huidige file
        Catch ex As Exception 'geef bericht aan gebruiker als het element niet geselecteerd kan worden
            MsgBox("Could not locate the element in the current model.", MsgBoxStyle.Information, "Delta Tools")
            ' The transaction is committed on both the failure path and the normal path, so it is
            ' always closed.
            SelTrans.Commit()
            Return
        End Try
        SelTrans.Commit()
    End Sub

    Public Sub WorkbookView1_RangeSelectionChanged(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs) Handles WorkbookView1.RangeSelectionChanged
        CurrRow = e.RangeSelection.Row
        CurrCol = e.RangeSelection.Column
        currRange = e.RangeSelection
        Dim strChange As String
        ' Row 0 is the header row, so selecting it does nothing.
        If CurrRow = 0 Then Exit Sub


        If Me.RibbonButton3.Checked Then
            Dim iDid As New List(Of Integer)
            ' Walks every row of the selection, starting at its top row; for example, selecting
            ' rows 3 to 5 gives row = 3, 4 and 5.
            For i = 0 To currRange.RowCount - 1
                Dim row As Integer = i + CurrRow

                Me.WorkbookView1.GetLock()
                Dim activeWorkbook As IWorkbook = Me.WorkbookView1.ActiveWorkbook
                Dim iActiveSheet As IRange = activeWorkbook.ActiveWorksheet.Cells

                Try
                    Try
                        'First get ElementId
                        Dim IDI As Integer = Convert.ToInt32(iActiveSheet(row, 0).Value.ToString)

                        iDid.Add(IDI)

                        Dim bPassDel As Boolean = False

                        'Now determine if sheet is Deleted, if not: use 'changein' for information Text.. 
                        If activeWorkbook.ActiveWorksheet.Name.Contains("Deleted") Then
                            strChange = "Removed Element, not present in this version"
                            bPassDel = True
                        End If

                        ' Column 1 is read only for sheets that are neither "Added" nor "Deleted",
                        ' so the removed-element text set just above is kept.
                        If activeWorkbook.ActiveWorksheet.Name.Contains("Added") Then
                            strChange = "None"
                            bPassDel = True
                        ElseIf Not bPassDel Then
                            strChange = iActiveSheet(row, 1).Value.ToString ' In all other cases this should be filled to properly update model from information
                        End If

                        ' A Modified sheet overwrites the column 1 text read above, so its
                        ' single-row selections open compFile2, the same as Deleted sheets.
                        If activeWorkbook.ActiveWorksheet.Name.Contains("Modified") Then
                            strChange = "Removed Element, not present in this version"
                            bPassDel = True
                        End If

                        If Not bPassDel Then strChange = iActiveSheet(row, 1).Value.ToString

                    Catch ex As Exception
                    End Try
                    ' If the selection starts past the last used row, the whole handler exits and
                    ' nothing is selected.
                    If CurrRow > Me.WorkbookView1.ActiveWorksheet.UsedRange.RowCount - 1 Then
                        Me.WorkbookView1.ReleaseLock()
                        Exit Sub
                    End If
                    Me.WorkbookView1.ReleaseLock()
                Catch ex As Exception
                    Me.WorkbookView1.ReleaseLock()
                End Try

            Next

            ' When one row is selected, strChange comes from that row; when several are selected,
            ' the text is dropped and only ids are passed.
            If iDid.Count = 0 Then Exit Sub
            If iDid.Count > 1 Then
                Dim iArray() As Integer
                Dim indexArr As Integer
                For Each iArrayNo As Integer In iDid
                    ' The array grows one slot per id, which copies iDid in order; for example,
                    ' ids {12, 40} give iArray(0)=12 and iArray(1)=40.
                    ReDim Preserve iArray(indexArr)
                    iArray(indexArr) = iArrayNo
                    indexArr = indexArr + 1
                Next
                SelectGoed(iArray)
            Else

                ' If column 1 of a sheet threw after the id was added, strChange is still Nothing
                ' here, and the compFile1 model is used.
                SelectGoed(iDid(0), strChange)

            End If
        End If

    End Sub

    Private Sub RibbonButton1_Click(sender As Object, e As EventArgs) Handles RibbonButton1.Click
        Me.OpenFileDialog1.Filter = "Revit Model Compare Sheet|*.xlsx*|Comma Delimited|*.csv|All Files|*.*"
        Dim dresult As DialogResult = Me.OpenFileDialog1.ShowDialog

        If dresult = System.Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If
        ' This load runs outside any Try, so a file that fails to open raises its exception out of
        ' this click handler.
        SetActiveWorkbook(WorkbookView1, Me.OpenFileDialog1.FileName) ' Open geladen file1.
        Dim activeWorkbook As IWorkbook = Me.WorkbookView1.ActiveWorkbook

        Me.WorkbookView1.GetLock()
        Try
            ' Clears the buttons from any previous workbook before adding the new sheet names.
            Me.btnSheets.DropDownItems.Clear()
            For index = 0 To activeWorkbook.Worksheets.Count - 1
                Dim subitem As New RibbonButton(activeWorkbook.Worksheets(index).Name)
                Me.btnSheets.DropDownItems.Add(subitem)
                AddHandler subitem.Click, AddressOf btnSheetClick

            Next
            Dim activeSheet As IRange = activeWorkbook.Worksheets(0).Cells
            ' The model paths are read from zero-based cells (4,0) and (6,0) of the first
            ' worksheet, which is A5 and A7; RibbonButton4_Click writes to the same cells of the
            ' Info sheet.
            SharedParams.compFile1 = (activeSheet(4, 0).Value.ToString) 'info filepath file1 
            SharedParams.compFile2 = (activeSheet(6, 0).Value.ToString) 'info filepath file2 
        Finally
            Me.WorkbookView1.ReleaseLock()
        End Try

    End Sub

    Public Sub btnSheetClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim activeWorkbook As IWorkbook = Me.WorkbookView1.ActiveWorkbook
        Me.WorkbookView1.GetLock()
        ' The button caption is the worksheet name, so sheet names must stay unique and unchanged
        ' for this lookup to work.
        Dim btnText As String = sender.text
        activeWorkbook.Worksheets(btnText).Select()
        Me.WorkbookView1.ReleaseLock()
    End Sub

    ''' <summary>
    ''' Returns True only when loading succeeds; a failure propagates to the caller once the Finally
    ''' block has released the lock.
    ''' </summary>
    Public Function SetActiveWorkbook(ByRef WorkbookView As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal wbName As String)
        WorkbookView.GetLock()
        Dim bResult As Boolean
        Try
            'Open workbook.
            Dim NewWorkbook As IWorkbook = SpreadsheetGear.Factory.GetWorkbook(wbName, System.Globalization.CultureInfo.CurrentCulture)
            ' Show workbook in view.
            WorkbookView.ActiveWorkbook = NewWorkbook
            bResult = True
            WorkbookView1.Visible = True
        Finally
            WorkbookView.ReleaseLock()
        End Try
        ' The save dialog then suggests the file that was loaded last.
        Me.SaveFileDialog1.FileName = wbName
        Return bResult
    End Function

    Private Sub RibbonButton2_Click(sender As Object, e As EventArgs) Handles RibbonButton2.Click
        Me.SaveFileDialog1.Filter = "Revit Model Compare Sheet|*.xlsx"
        Dim dresult As DialogResult = Me.SaveFileDialog1.ShowDialog

        If dresult = System.Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If
        SaveActiveWorkbook(WorkbookView1, Me.SaveFileDialog1.FileName)
        ' Recorded so that the next frmSelector_Load pre-fills its open dialog with this path.
        SharedParams.LastSave = Me.SaveFileDialog1.FileName
    End Sub

    Public Sub SaveActiveWorkbook(ByRef WorkbookView As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal wbName As String)
        WorkbookView.GetLock()
        Try
            ' Saves in the .xlsx format whatever extension the chosen name has.
            WorkbookView.ActiveWorkbook.SaveAs(wbName, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
            MsgBox("Saved as " & wbName, MsgBoxStyle.Information, "ZALMETIX")
        Finally
            WorkbookView.ReleaseLock()
        End Try
    End Sub

    Private Sub RibbonButton4_Click(sender As Object, e As EventArgs) Handles RibbonButton4.Click
        ' The flag is cleared first so that only a change made in frmSelLinks during this call
        ' causes the Info sheet to be rewritten.
        SharedParams.SheetFileUpd = False
        Me.Visible = False
        Dim frmRemapLink As frmSelLinks = New frmSelLinks
        frmRemapLink.ShowDialog()
        Me.Visible = True
        If SharedParams.SheetFileUpd Then
            ' Update infosheet
            WorkbookView1.GetLock()
            Try
                Dim activeWorkbook As IWorkbook = Me.WorkbookView1.ActiveWorkbook
                ' Throws if the workbook has no sheet named Info; the lock is still released by
                ' the Finally block.
                Dim NewWorksheet As IRange = activeWorkbook.Worksheets("Info").Cells
                NewWorksheet(4, 0).Value = SharedParams.compFile1  'file1 info
                NewWorksheet(6, 0).Value = SharedParams.compFile2   'file2 info
            Finally
                WorkbookView1.ReleaseLock()
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only if it is attached to an event somewhere else.
    ''' </summary>
    Private Sub RibbonButton5_Click(sender As Object, e As EventArgs)
        DuplicateView()
    End Sub

    Private Sub RibbonButton6_Click(sender As Object, e As EventArgs)
        setCatVis()
    End Sub
End Class
