''' <summary>
''' The Change Manager from its Execute: the dialogs, the difference workbook, the status written into
''' both models and the comparison project that links them.
''' </summary>
Public Class ChangeManagerTests

    <Fact>
    Public Sub ComparesTwoRevisionsMarksBothModelsAndLinksThem()
        Settle()
        OnUiThread(
            Sub(output)
                Dim folder = NewFolder()
                ' Previous holds wall 100, floor 200 and beams 400 and 401. Current widens the
                ' wall, lengthens beam 401, drops the floor and adds column 301, so every status
                ' appears: 100 and 401 modified, 200 removed, 301 new and 400 unchanged.
                Dim previous = Model(folder, "Previous", Wall(100), Floor(200), Beam(400), Beam(401))
                Dim current = Model(folder, "Current", Wall(100, width:=1), Column(301), Beam(400), Beam(401, length:=23))
                Dim user As New User()

                Dim xlsx = Compare(user, current, previous)

                ' Nothing the user was set to answer is still pending, and the demo-mode notice is
                ' the only message shown.
                Assert.Equal(0, user.Pending)
                Assert.Equal({"Delta Tools running in Demo mode, only 20 elements per category will be considered."}, user.Messages)
                Assert.True(File.Exists(xlsx))
                ' Walls holds only wall 100 and Structural Beams holds 400 and 401, so joining the
                ' two sheets gives these three rows in this order.
                Assert.Equal({New String() {"100", "Mod: , Width"}, New String() {"400", "No Change"},
                              New String() {"401", "Mod: , Length"}}, Rows(xlsx, "Walls").Concat(Rows(xlsx, "Structural Beams")))
                Assert.Equal({New String() {"301", "New Element, not present in older version"}}, Rows(xlsx, "Structural Columns"))
                ' The current model has no floor: the removed one goes under the header.
                Assert.Equal({New String() {"200", "Removed Element, not present in this version"}}, Rows(xlsx, "Floors"))
                ' The suffixed sheets sort each category's elements by kind of change, and Ids
                ' reads only the id column. Walls - Deleted stays empty because wall 100 survives
                ' as a modification.
                Assert.Equal({"200"}, Ids(xlsx, "Floors - Deleted"))
                Assert.Equal({"301"}, Ids(xlsx, "Structural Columns - Added"))
                Assert.Equal({New String() {"100", "Mod: , Width"}}, Rows(xlsx, "Walls - Modified"))
                Assert.Empty(Ids(xlsx, "Walls - Deleted"))

                ' Statuses are written into both models: into the current one for the elements it
                ' holds, and into the previous one for floor 200, which only it has, and for beam
                ' 400.
                Dim statusNow = DeltaStatus(current)
                Assert.Equal("Mod: , Width", statusNow("100"))
                Assert.Equal("New Element, not present in older version", statusNow("301"))
                Assert.Equal("No Change", statusNow("400"))
                Dim statusBefore = DeltaStatus(previous)
                Assert.Equal("Removed Element, not present in this version", statusBefore("200"))
                Assert.Equal("No Change", statusBefore("400"))

                ' Each model is linked into the project at SaveAsPath through a copy with an
                ' underscore added to its name, the current model first and the previous one
                ' second.
                Assert.True(File.Exists(Path.Combine(folder, "Current_.rvt")))
                Assert.True(File.Exists(Path.Combine(folder, "Previous_.rvt")))
                Assert.Equal({"Revit: linked " & Path.Combine(folder, "Current_.rvt") & " in " & SaveAsPath,
                              "Revit: linked " & Path.Combine(folder, "Previous_.rvt") & " in " & SaveAsPath}, Lines(output, "Revit: linked"))
                ' The current model, active at the start, is closed by then: the new project's views are zoomed.
                Assert.Equal({"Revit: zoomed Level 1 in " & SaveAsPath}, Lines(output, "Revit: zoomed"))

                ' The selector's sheet menu must offer the workbook's sheets by name, in the
                ' workbook's own order.
                Dim selector = Application.OpenForms.OfType(Of frmSelector)().Single()
                Using wbk As New ClosedXML.Excel.XLWorkbook(xlsx)
                    Assert.Equal(wbk.Worksheets.Select(Function(s) s.Name), selector.btnSheets.DropDownItems.Cast(Of ToolStripItem)().Select(Function(i) i.Text))
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub KeepsTheModelsTheProjectAndTheWorkbookApartWhateverLiesInTheFolder()
        Settle()
        OnUiThread(
            Sub(output)
                Dim folder = NewFolder()
                ' Upper-case extensions, a copy left by an earlier run that failed, and a folder in the
                ' way of the second copy's name until the first copy has its own.
                Dim current = Path.Combine(folder, "Current.RVT")
                File.Move(Model(folder, "Current", Wall(100, width:=1)), current)
                Dim previous = Path.Combine(folder, "Previous.RVT")
                File.Move(Model(folder, "Previous", Wall(100)), previous)
                ' A leftover Current_.tmp beside the models must not stop the run.
                File.WriteAllText(Path.Combine(folder, "Current_.tmp"), "left by an earlier run")
                Dim inTheWay = Directory.CreateDirectory(Path.Combine(folder, "Previous_.rvt")).FullName
                Dim firstCopy = Path.Combine(folder, "Current_.rvt")
                ' This task waits for the first copy to appear and removes the directory named
                ' Previous_.rvt 200 ms later. The second copy can therefore be made only if the
                ' comparison keeps trying until that name is freed.
                Threading.Tasks.Task.Run(Sub()
                                             Do Until File.Exists(firstCopy)
                                                 Threading.Thread.Sleep(20)
                                             Loop
                                             Threading.Thread.Sleep(200)
                                             Directory.Delete(inTheWay)
                                         End Sub)

                Dim xlsx = Compare(New User(), current, previous)

                ' The project is named from today's year, month and day without zero padding. It
                ' is placed in the models' folder and takes their upper-case extension.
                Assert.Equal(Path.Combine(folder, "Comparison Project " & Date.Now.Year & "-" & Date.Now.Month & "-" & Date.Now.Day & ".RVT"), SaveAsPath)
                Assert.Equal(Path.ChangeExtension(SaveAsPath, ".xlsx"), xlsx)
                Assert.Equal({New String() {"100", "Mod: , Width"}}, Rows(xlsx, "Walls"))
                ' SaveAsPath must still hold the project, an XML document rooted at Model, and not
                ' the workbook written beside it.
                Assert.Equal("Model", XDocument.Load(SaveAsPath).Root.Name.LocalName)
                Assert.Equal("Mod: , Width", DeltaStatus(current)("100"))
                ' Status reaches the original current model and both copies. By this point
                ' inTheWay names the second copy, which was made once the directory was gone.
                Assert.Equal("Mod: , Width", DeltaStatus(firstCopy)("100"))
                Assert.Equal("Mod: , Width", DeltaStatus(inTheWay)("100"))
                ' The project links the copies, not the original files, in the order current, then
                ' previous.
                Assert.Equal({"Revit: linked " & firstCopy & " in " & SaveAsPath, "Revit: linked " & inTheWay & " in " & SaveAsPath},
                             Lines(output, "Revit: linked"))
            End Sub)
    End Sub

    <Fact>
    Public Sub AComparisonThatFailsClosesTheModelsItOpenedAndFreesTheWorkbook()
        Settle()
        OnUiThread(
            Sub(output)
                Dim folder = NewFolder()
                Dim current = Model(folder, "Current", Wall(100))

                ' The previous revision is not there: the comparison fails as it opens it.
                Assert.Throws(Of FileNotFoundException)(Sub() Compare(New User(), current, Path.Combine(folder, "Previous.rvt")))

                ' Only the current model was opened before the failure, and it is closed without
                ' saving.
                Assert.Equal({"Revit: closed " & current & " (not saved)"}, Lines(output, "Revit: closed"))
                ' The changes form's WorkbookView must end unlocked even though the comparison
                ' threw partway through.
                Assert.True(Unlocked(Application.OpenForms.OfType(Of frmChanges)().Single().WorkbookView1))
            End Sub)
    End Sub

    <Fact>
    Public Sub OpenDocumentsAsksForEachFileAndKeepsTheSettings()
        Settle()
        OnUiThread(
            Sub(output)
                Dim folder = NewFolder()
                Dim current = Model(folder, "Current", Wall(100))
                Dim template = Model(folder, "Template")
                Dim user As New User()
                ' Button2 answers frmInfo. In frmOpenDocs, Button3 is pressed four times: with no
                ' current model, with no previous model, with no template, and finally with every
                ' field filled. Each refusal gives one message, answered OK, and the save dialog
                ' is then cancelled.
                user.Answer("frmInfo", Sub(f) CType(f, frmInfo).Button2.PerformClick()).Msg("OK").
                    Answer("frmOpenDocs", Sub(f)
                                              Dim d = CType(f, frmOpenDocs)
                                              d.txtCurMod.Text = ""
                                              d.Button3.PerformClick()
                                              d.txtCurMod.Text = current
                                              d.Button3.PerformClick()
                                              d.txtPrevMod.Text = current
                                              d.txtTemplate.Text = ""
                                              d.Button3.PerformClick()
                                              d.txtTemplate.Text = template
                                              d.txtTolerance.Text = "0.5"
                                              d.cbMaterials.Checked = True
                                              d.Button3.PerformClick()
                                              d.Close()
                                          End Sub).Msg("OK").Msg("OK").Msg("OK").
                    Answer("DialogForm", Sub(f) User.Click(f, "Cancel"))

                Run(New cmdChangeManager(), current)

                Assert.Equal(0, user.Pending)
                ' The first message, answered right after frmInfo, is skipped. The rest are the
                ' three refusals, in the order the fields were left empty.
                Assert.Equal({"Please specify the current revision of the model to analyze.",
                              "Please specify the previous revision of the model to analyze.",
                              "Please specify a template file."}, user.Messages.Skip(1))
                ' Tolerance, materials flag and template from the accepted attempt are kept in the
                ' application's settings even though the run is then cancelled.
                Assert.Equal(0.5, Global.DeltaTools.My.Settings.ToleranceCheck)
                Assert.True(Global.DeltaTools.My.Settings.MaterialsCheck)
                Assert.Equal(template, Global.DeltaTools.My.Settings.TemplateFile)
                ' Cancelled at the save dialog: no model was read and nothing was compared.
                Assert.Empty(Lines(output, "Revit: opened").Skip(1))
                Assert.Empty(Application.OpenForms.OfType(Of frmSelector)())
            End Sub)
    End Sub

    <Fact>
    Public Sub DemoModeComparesTwentyElementsOfACategory()
        Settle()
        OnUiThread(
            Sub(output)
                Dim folder = NewFolder()
                ' Both models get the same twenty-five walls, ids 100 to 124.
                Dim walls = Enumerable.Range(100, 25).Select(Function(id) Wall(id)).ToArray()
                Dim xlsx = Compare(New User(), Model(folder, "Current", walls), Model(folder, "Previous", walls))

                ' Demo mode stops at twenty elements per category, so only walls 100 to 119 reach
                ' the sheet, each unchanged.
                Assert.Equal(Enumerable.Range(100, 20).Select(Function(id) {id.ToString(), "No Change"}), Rows(xlsx, "Walls"))
            End Sub)
    End Sub
End Class
