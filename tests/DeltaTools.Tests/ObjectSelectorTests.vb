Imports ClosedXML.Excel

''' <summary>
''' The object selector from its Execute, on a compare sheet of the shape the Change Manager writes.
''' </summary>
Public Class ObjectSelectorTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own folder and models. The
    ''' previous model also holds floor 200.
    ''' </summary>
    Private ReadOnly folder As String = NewFolder()
    Private ReadOnly current As String = Model(folder, "Current", Wall(100), Wall(101))
    Private ReadOnly previous As String = Model(folder, "Previous", Wall(100), Wall(101), Floor(200))

    ''' <summary>
    ''' Cells A5 and A7 of Info hold the two model paths, which the selector reads into compFile1
    ''' and compFile2. Row 999 of Walls exists in neither model, and the "checked" note sits in
    ''' column B of the Deleted sheet.
    ''' </summary>
    Private Function CompareSheet() As String
        Dim file = Path.Combine(folder, "Compare.xlsx")
        Using wbk As New XLWorkbook()
            Dim info = wbk.AddWorksheet("Info")
            info.Cell(5, 1).SetValue(current)
            info.Cell(7, 1).SetValue(previous)
            Fill(wbk.AddWorksheet("Walls"), {"100", "No Change"}, {"101", "Mod: , Width"}, {"999", "No Change"})
            Fill(wbk.AddWorksheet("Walls - Deleted"), {"200"}, {"100", "checked"})
            Fill(wbk.AddWorksheet("Walls - Modified"), {"101", "Mod: , Width"})
            wbk.SaveAs(file)
        End Using
        Return file
    End Function

    ''' <summary>
    ''' Puts the header "ID:" in A1 and data from row 2 on. Rows may have different lengths.
    ''' </summary>
    Private Shared Sub Fill(sheet As IXLWorksheet, ParamArray rows As String()())
        sheet.Cell(1, 1).SetValue("ID:")
        For r = 0 To rows.Length - 1
            For c = 0 To rows(r).Length - 1
                sheet.Cell(r + 2, c + 1).SetValue(rows(r)(c))
            Next
        Next
    End Sub

    ''' <summary>Starts the selector and opens the compare sheet through its Open button.</summary>
    Private Function OpenSelector(user As User) As frmSelector
        Run(New cmdObjectSelector(), current)
        Dim selector = Application.OpenForms.OfType(Of frmSelector)().Single()
        ' The file dialog is queued before the click, because the click shows it modally.
        user.File(CompareSheet())
        selector.RibbonButton1.PerformClick()
        Return selector
    End Function

    ''' <summary>
    ''' Grid row 0 is the header, so grid row r is sheet row r + 1. For example, Walls row 1 is id
    ''' 100 and row 2 is id 101.
    ''' </summary>
    Private Shared Sub Pick(selector As frmSelector, sheet As String, ParamArray rows As Integer())
        selector.btnSheets.DropDownItems.Cast(Of ToolStripItem)().First(Function(i) i.Text = sheet).PerformClick()
        Dim grid = selector.WorkbookView1.Controls.OfType(Of DataGridView)().First()
        ' Clearing the selection first leaves only the given rows selected.
        grid.ClearSelection()
        For Each r In rows
            grid.Rows(r).Cells(0).Selected = True
        Next
    End Sub

    <Fact>
    Public Sub SelectsTheElementsOfTheRowsPickedInEitherModel()
        Settle()
        OnUiThread(
            Sub(output)
                Dim user As New User()
                Dim selector = OpenSelector(user)
                Assert.Equal({"Info", "Walls", "Walls - Deleted", "Walls - Modified"},
                             selector.btnSheets.DropDownItems.Cast(Of ToolStripItem)().Select(Function(i) i.Text))
                Assert.Equal(current, compFile1)
                Assert.Equal(previous, compFile2)

                ' Nothing follows the sheet until Dynamic is checked.
                Pick(selector, "Walls", 1)
                Assert.Empty(Lines(output, "Revit: selected"))
                ' RibbonButton3 turns on Dynamic, so later picks select in Revit.
                selector.RibbonButton3.PerformClick()

                ' The Deleted and Modified sheets select in the previous model, while plain Walls
                ' selects in the current one. Several rows are joined with commas in row order.
                Pick(selector, "Walls - Deleted", 1)
                Assert.Equal("Revit: selected 200 in " & previous, Lines(output, "Revit: selected").Last())
                ' A note beside a deleted element does not send it to the current model.
                Pick(selector, "Walls - Deleted", 2)
                Assert.Equal("Revit: selected 100 in " & previous, Lines(output, "Revit: selected").Last())
                Pick(selector, "Walls - Modified", 1)
                Assert.Equal("Revit: selected 101 in " & previous, Lines(output, "Revit: selected").Last())
                Pick(selector, "Walls", 2)
                Assert.Equal("Revit: selected 101 in " & current, Lines(output, "Revit: selected").Last())
                Pick(selector, "Walls", 1, 2)
                Assert.Equal("Revit: selected 100,101 in " & current, Lines(output, "Revit: selected").Last())

                ' Id 999 is missing from the current model. Each such pick raises one box, even
                ' alongside the found id 100, so an answer is queued before each pick.
                user.Msg("OK")
                Pick(selector, "Walls", 3)
                user.Msg("OK")
                Pick(selector, "Walls", 1, 3)
                Assert.Equal({"Could not locate the element in the current model.", "Could not locate the element in the current model."}, user.Messages)
                Assert.Equal(0, user.Pending)
            End Sub)
    End Sub

    <Fact>
    Public Sub DuplicatesTheActiveViewAndMakesTheCategoriesTransparent()
        Settle()
        OnUiThread(
            Sub(output)
                Run(New cmdObjectSelector(), current)
                Dim selector = Application.OpenForms.OfType(Of frmSelector)().Single()

                selector.DuplicateView()
                selector.setCatVis()

                ' The test expects four "duplicated ... as dependent" lines for the active view
                ' "Level 1".
                Assert.Equal(4, Lines(output, "Revit: duplicated Level 1 as dependent in " & current).Length)
                ' The override lines must name these five categories in exactly this order.
                Assert.Equal({"Walls", "Floors", "Structural Columns", "Columns", "Structural Framing"}.Select(Function(c) "Revit: override " & c & " in Level 1"),
                             Lines(output, "Revit: override"))
            End Sub)
    End Sub

    <Fact>
    Public Sub ASheetWithoutTheModelPathsFailsToOpenAndLeavesTheViewFree()
        Settle()
        OnUiThread(
            Sub(output)
                Dim user As New User()
                Run(New cmdObjectSelector(), current)
                Dim selector = Application.OpenForms.OfType(Of frmSelector)().Single()
                Dim csv = Path.Combine(folder, "Walls.csv")
                ' A CSV carries no Info sheet and so holds no model paths. The open fails with
                ' NullReferenceException, and Unlocked then checks that the workbook view's lock
                ' was still released.
                File.WriteAllText(csv, "ID:,Tracked Changes:" & vbLf & "100,No Change" & vbLf)
                user.File(csv)

                Assert.Throws(Of NullReferenceException)(Sub() selector.RibbonButton1.PerformClick())
                Assert.Equal(0, user.Pending)
                Assert.True(Unlocked(selector.WorkbookView1))
            End Sub)
    End Sub

    <Fact>
    Public Sub RemapsThePathsIntoInfoAndSavesTheSheet()
        Settle()
        OnUiThread(
            Sub(output)
                Dim user As New User()
                Dim selector = OpenSelector(user)
                Dim saved = Path.Combine(folder, "Saved.xlsx")
                ' The first Button1 click, with only the current path changed, raises "Please
                ' specify both paths.", answered by the queued OK. The second click carries both
                ' paths.
                user.Answer("frmSelLinks", Sub(f)
                                               Dim links = CType(f, frmSelLinks)
                                               links.txtCurMod.Text = "/models/Current 2.rvt"
                                               links.Button1.PerformClick()
                                               links.txtPrevMod.Text = "/models/Previous 2.rvt"
                                               links.Button1.PerformClick()
                                           End Sub).Msg("OK")
                ' RibbonButton4 opens the links form, and RibbonButton2 saves through a save
                ' dialog followed by a "Saved as" box.
                selector.RibbonButton4.PerformClick()
                user.File(saved).Msg("OK")
                selector.RibbonButton2.PerformClick()

                Assert.Equal(0, user.Pending)
                Assert.Equal({"Please specify both paths.", "Saved as " & saved}, user.Messages)
                Using wbk As New XLWorkbook(saved)
                    Assert.Equal("/models/Current 2.rvt", wbk.Worksheet("Info").Cell(5, 1).GetString())
                    Assert.Equal("/models/Previous 2.rvt", wbk.Worksheet("Info").Cell(7, 1).GetString())
                    ' Checks that the sheet's own data survived the save unchanged.
                    Assert.Equal("Mod: , Width", wbk.Worksheet("Walls").Cell(3, 2).GetString())
                End Using
            End Sub)
    End Sub
End Class
