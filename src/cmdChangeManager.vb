' Compares two models in a command. It shows a first-run prompt, a licence check and a
' document-selection dialog. It then adds a shared 'Delta Status' instance parameter to five
' categories in each model, fills it from the element ids and statuses held in the difView
' workbook, saves both models, copies them next to the originals under '_' names, and links both
' copies into a project made from a template. Execute drives the whole sequence and calls
' SetParameterValue for every status it writes. SetAndOpenExternalSharedParamFile must run before
' RawCreateProjectParameterFromExistingSharedParameter, which binds to whichever document is
' active, so each model is activated first.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes

''' <summary>
''' Manual transaction mode lets Execute open and commit its own named transactions on each
''' document; this class adds only the attributes, and Execute comes from the base class.
''' </summary>
<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual)>
Public Class cmdChangeManager
    Inherits c_cmdChangeManager
End Class
''' <summary>
''' Holds the application and the element set passed to the command; Execute replaces selectionSet
''' with that set, so the initial New ElementSet only stands until then.
''' </summary>
Public Class globalvars
    Public globalapp As UIApplication
    Public selectionSet As New ElementSet
End Class
''' <summary>
''' Implements the command entry point plus helpers for writing parameter values and binding shared
''' parameters; gvlf and gvcmd are Shared, so they keep the last run's data after Execute returns,
''' while the modeless selector form may still be open.
''' </summary>
Public Class c_cmdChangeManager
    Implements IExternalCommand

    Public Shared gvlf As globalvars
    Public Shared gvcmd As ExternalCommandData

    ''' <summary>
    ''' Returns Failed only when the rename loop gives up, and Succeeded at the end of a full run;
    ''' exceptions from opening documents, reading the workbook or binding propagate out. When GoOn
    ''' is still False after the document dialog, nothing is changed and the function ends without
    ''' an explicit Return, giving the default value of Result.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        LaunchedLocal = True
        ' The flag is set before the question is asked, so the prompt is offered once whatever the
        ' answer.
        If My.Settings.Ran = False Then
            My.Settings.Ran = True
            Dim useranswer As Integer
            useranswer = MsgBox("Welcome to Delta Tools!" & vbCrLf & "This is your first run on this machine using this application." & vbCrLf & "Would you like to review important instructional information first?", vbYesNo, "ZALMETIX")
            If useranswer = vbYes Then
                Dim frmHelpCl As New frmHelp
                frmHelpCl.ShowDialog()
            End If
        End If

        ' CheckL runs only when ActiveLic is False on entry; if it is still False afterwards the
        ' info dialog is shown, and the notice below follows whenever it stays False.
        If ActiveLic = False Then
            CheckL()
            If ActiveLic = False Then
                Dim frmInfoCl As New frmInfo
                frmInfoCl.ShowDialog()
            End If
        End If

        If ActiveLic = False Then
            MsgBox("Delta Tools running in Demo mode, only 20 elements per category will be considered.", MsgBoxStyle.Information, "ZALMETIX")
        End If

        ' GoOn is cleared before the document dialog, so the comparison branch runs only if it
        ' becomes True while that dialog is open; a value left from an earlier run cannot carry
        ' over.
        GoOn = False

        ' A new globalvars is made on each run, replacing the Shared instance from any earlier
        ' run.
        gvlf = New globalvars
        gvlf.globalapp = commandData.Application
        gvlf.selectionSet = elements
        gvcmd = commandData

        Dim frmOpenDocumentsDialog As New frmOpenDocs
        frmOpenDocumentsDialog.ShowDialog()

        If Not GoOn Then
        Else

            ' frmChanges is modal, so SaveAsPath, difView and XLSPath are read below only after it
            ' closes.
            Dim frmChangesDialog As New frmChanges
            frmChangesDialog.ShowDialog()

            ' Copy the Original Template to the SaveAs Path
            Try
                ' Please do not remove/change the Try-Catch Block. It ensures compatability with MAC files (HFS)
                If My.Computer.FileSystem.FileExists(SaveAsPath) Then
                    ' CopyFile without the overwrite flag fails when the target exists, hence the
                    ' delete first; any failure is swallowed, so the run goes on with whatever
                    ' file, if any, is at SaveAsPath.
                    My.Computer.FileSystem.DeleteFile(SaveAsPath)
                End If
                My.Computer.FileSystem.CopyFile(My.Settings.TemplateFile, SaveAsPath)
            Catch
            End Try

            ' Gives the assembly's folder by removing the file name from its full path; the shared
            ' parameter file is then looked for in a 'Shared Parameters' subfolder next to the
            ' assembly.
            Dim location As String = MyBase.GetType().Assembly.Location
            Dim folder As String = location.Replace("DeltaTools.dll", "")

            Dim uiapp As UIApplication = commandData.Application
            Dim uidoc As UIDocument = uiapp.ActiveUIDocument
            Dim app As Autodesk.Revit.ApplicationServices.Application = uiapp.Application

            ' Output names sit next to the compared files, e.g. "A.rvt" becomes "A_.tmp" and,
            ' after the rename below, "A_.rvt". Only the extension is replaced, whatever its case.
            Dim Compfile1_t As String = System.IO.Path.ChangeExtension(SharedParams.compFile1, Nothing) & "_.tmp"
            Dim Compfile2_t As String = System.IO.Path.ChangeExtension(SharedParams.compFile2, Nothing) & "_.tmp"

            ' Open Model1 and Add Delta Parameters
            Dim uidoc1 As UIDocument = uiapp.OpenAndActivateDocument(SharedParams.compFile1)
            ' Opening and activating makes this model the ActiveUIDocument, which
            ' RawCreateProjectParameterFromExistingSharedParameter binds to.
            doc1 = uidoc1.Document
            Dim t1 As Transaction = New Transaction(uidoc1.Document, "Apply Delta Parameters")
            ' Binding a parameter changes the document, so it must happen inside a started
            ' transaction; the commit below makes the binding stick.
            t1.Start()

            ' Set and open the shared parameter file
            Call SetAndOpenExternalSharedParamFile(app, (folder & "\Shared Parameters\DeltaTools.txt"))

            '' Add the Delta Parameters to the corresponding categories
            Dim CSD As CategorySet = app.Create.NewCategorySet()

            ' Categories are looked up by their display names, so these lookups depend on the
            ' names the document reports; all five go into one set so a single binding covers
            ' them.
            Dim Catt1 As Category = uidoc1.Document.Settings.Categories.Item("Floors")
            CSD.Insert(Catt1)
            Dim Catt2 As Category = uidoc1.Document.Settings.Categories.Item("Structural Columns")
            CSD.Insert(Catt2)
            Dim Catt3 As Category = uidoc1.Document.Settings.Categories.Item("Structural Framing")
            CSD.Insert(Catt3)
            Dim Catt4 As Category = uidoc1.Document.Settings.Categories.Item("Walls")
            CSD.Insert(Catt4)
            Dim Catt5 As Category = uidoc1.Document.Settings.Categories.Item("Columns")
            CSD.Insert(Catt5)

            '' Raw Create Project Parameters from existing Shared Parameters
            RawCreateProjectParameterFromExistingSharedParameter(app, "Delta Status", CSD, BuiltInParameterGroup.PG_FAMILY_PARAM, True)
            ' Committing before the second model is activated keeps each binding inside its own
            ' document's transaction.
            t1.Commit()

            ' Open Model2 and Add the Delta Parameters
            Dim uidoc2 As UIDocument = uiapp.OpenAndActivateDocument(SharedParams.compFile2)
            ' The same steps are repeated for the second model, which becomes the active document
            ' so the binding lands in it rather than in the first.
            doc2 = uidoc2.Document
            Dim t2 As Transaction = New Transaction(uidoc2.Document, "Apply Delta Parameters")
            t2.Start()


            '' Set and open the shared parameter file
            Call SetAndOpenExternalSharedParamFile(app, (folder & "\Shared Parameters\DeltaTools.txt"))

            '' Add the Delta Parameters to the corresponding categories
            Dim CS2D As CategorySet = app.Create.NewCategorySet()


            Dim Catt2_1 As Category = uidoc2.Document.Settings.Categories.Item("Floors")
            CS2D.Insert(Catt2_1)
            Dim Catt2_2 As Category = uidoc2.Document.Settings.Categories.Item("Structural Columns")
            CS2D.Insert(Catt2_2)
            Dim Catt2_3 As Category = uidoc2.Document.Settings.Categories.Item("Structural Framing")
            CS2D.Insert(Catt2_3)
            Dim Catt2_4 As Category = uidoc2.Document.Settings.Categories.Item("Walls")
            CS2D.Insert(Catt2_4)
            Dim Catt2_5 As Category = uidoc2.Document.Settings.Categories.Item("Columns")
            CS2D.Insert(Catt2_5)

            '' Raw Create Project Parameters from existing Shared Parameters
            RawCreateProjectParameterFromExistingSharedParameter(app, "Delta Status", CS2D, BuiltInParameterGroup.PG_FAMILY_PARAM, True)
            t2.Commit()

            '' Add the Delta Comparison output to the parameters "Delta Status" in both models
            '' Change focus back to model 1
            uidoc1 = uiapp.OpenAndActivateDocument(SharedParams.compFile1)

            ' The first model is reactivated before its values are written; the transaction is on
            ' uidoc1.Document, so the writes go to that model.
            Dim tCOPY As Transaction = New Transaction(uidoc1.Document, "Apply Delta Parameter Values")
            tCOPY.Start()

            Dim catCollOneFloors As FilteredElementCollector = New FilteredElementCollector(uidoc1.Document).OfCategory(BuiltInCategory.OST_Floors)
            Dim catCollTwoStrFraming As FilteredElementCollector = New FilteredElementCollector(uidoc1.Document).OfCategory(BuiltInCategory.OST_StructuralFraming)
            Dim catCollThreeStrColumn As FilteredElementCollector = New FilteredElementCollector(uidoc1.Document).OfCategory(BuiltInCategory.OST_StructuralColumns)
            Dim catCollFourWalls As FilteredElementCollector = New FilteredElementCollector(uidoc1.Document).OfCategory(BuiltInCategory.OST_Walls)
            Dim catCollFiveColumns As FilteredElementCollector = New FilteredElementCollector(uidoc1.Document).OfCategory(BuiltInCategory.OST_Columns)

            ' UnionWith merges the five single-category collectors into one, so each element of
            ' those categories is visited once; ToElements fixes the list before any writes start.
            Dim allFilteredElements As FilteredElementCollector = catCollOneFloors.UnionWith(catCollTwoStrFraming).UnionWith(catCollThreeStrColumn).UnionWith(catCollFourWalls).UnionWith(catCollFiveColumns)
            Dim allelements As ICollection(Of Element) = allFilteredElements.ToElements()

            Dim difWb As SpreadsheetGear.IWorkbook
            Dim Cells As SpreadsheetGear.IRange
            Dim UsedRange As SpreadsheetGear.IRange
            ' The workbook lock is held through the reading and the parameter writes, and is
            ' released after both loops, or when the reading fails.
            difView.GetLock()
            ' The workbook is fetched by name from the view's workbook set, and its sheets by name
            ' or index.
            difWb = difView.ActiveWorkbookSet.Workbooks.Item("Difference Document.xlsx")
            Cells = difWb.Worksheets.Item("Info").Cells
            UsedRange = difWb.Worksheets.Item("Info").UsedRange
            ' lineNoList and keyDataList are parallel: position i holds an element id and the
            ' status from the same row, appended sheet after sheet, so row order across the sheets
            ' sets the positions.
            Dim lineNoList As New List(Of Integer)
            Dim keyDataList As New List(Of String)
            Try
                Dim cnt As Integer
                ' Reads the worksheets at indices 1 through 5 in turn, each with its own used
                ' range.
                For cnt = 1 To 5
                    Cells = difWb.Worksheets.Item(cnt).Cells
                    UsedRange = difWb.Worksheets.Item(cnt).UsedRange
                    ' Cells are zero-based: row 0 is skipped as a header, column 0 holds the element
                    ' id and column 1 the status. A row with an empty status cell gives an empty
                    ' status.
                    For nsht As Integer = 1 To UsedRange.RowCount - 1
                        ' CInt turns an empty id cell into 0 and fails on text that is not a
                        ' number; such a failure releases the lock and rethrows, ending the
                        ' command with both models bound but not filled.
                        lineNoList.Add(CInt(Cells(nsht, 0).Value))
                        ' Both branches store the status text; Convert.ToString gives an empty
                        ' string for an empty cell, while a cell containing 'Mod:' is stored
                        ' through ToString unchanged.
                        If Convert.ToString(Cells(nsht, 1).Value).Contains("Mod:") Then
                            keyDataList.Add(Cells(nsht, 1).Value.ToString().Substring(0))
                        Else
                            keyDataList.Add(Convert.ToString(Cells(nsht, 1).Value))
                        End If
                    Next
                Next
            Catch
                difView.ReleaseLock()
                Throw
            End Try

            'Set all parameters to Empty every time - This prevents and records that were modified but not flagged by Third Party software from being edited
            For Each e As Element In allelements
                ' The parameter is found by scanning the element's parameters for the name and is
                ' then written through LookupParameter, so an element without the binding is
                ' skipped and a failure in SetParameterValue is swallowed for that element only.
                Dim publishedParams As ParameterSet = e.Parameters
                For Each p As Parameter In publishedParams
                    If p.Definition.Name = "Delta Status" Then
                        Try
                            Dim parameterDelta As Parameter
                            parameterDelta = e.LookupParameter("Delta Status")
                            SetParameterValue(parameterDelta, "Empty")
                        Catch Ex As Exception
                        End Try
                    End If
                Next
            Next

            'Set the 'Delta Status' that coresponds with the UniqueId to the proper status
            For Each e As Element In allelements
                ' IndexOf returns the first position of the element id, so when an id appears in
                ' several rows or sheets the earliest wins; an id not in the sheets gives -1, the
                ' list access throws, the Catch swallows it and the element keeps 'Empty'.
                ' Example: id 5021 found at position 7 gets keyDataList(7).
                Dim publishedParams As ParameterSet = e.Parameters
                For Each p As Parameter In publishedParams
                    If p.Definition.Name = "Delta Status" Then
                        Try
                            Dim parameterDelta As Parameter
                            parameterDelta = e.LookupParameter("Delta Status")
                            SetParameterValue(parameterDelta, keyDataList(lineNoList.IndexOf(e.Id.IntegerValue)))
                        Catch Ex As Exception
                        End Try
                    End If
                Next
            Next
            difView.ReleaseLock()

            ' The commit keeps the status values in the first model; the model is saved when it is
            ' closed below.
            tCOPY.Commit()

            ' Change focus to model 2
            uidoc2 = uiapp.OpenAndActivateDocument(SharedParams.compFile2)

            Dim tCOPY2 As Transaction = New Transaction(uidoc2.Document, "Apply Delta Parameter Values")
            tCOPY2.Start()

            Dim catColl2OneFloors As FilteredElementCollector = New FilteredElementCollector(uidoc2.Document).OfCategory(BuiltInCategory.OST_Floors)
            Dim catColl2TwoStrFraming As FilteredElementCollector = New FilteredElementCollector(uidoc2.Document).OfCategory(BuiltInCategory.OST_StructuralFraming)
            Dim catColl2ThreeStrColumn As FilteredElementCollector = New FilteredElementCollector(uidoc2.Document).OfCategory(BuiltInCategory.OST_StructuralColumns)
            Dim catColl2FourWalls As FilteredElementCollector = New FilteredElementCollector(uidoc2.Document).OfCategory(BuiltInCategory.OST_Walls)
            Dim catColl2FiveColumns As FilteredElementCollector = New FilteredElementCollector(uidoc2.Document).OfCategory(BuiltInCategory.OST_Columns)

            Dim allFilteredElements2 As FilteredElementCollector = catColl2OneFloors.UnionWith(catColl2TwoStrFraming).UnionWith(catColl2ThreeStrColumn).UnionWith(catColl2FourWalls).UnionWith(catColl2FiveColumns)
            ' The same id and status lists are reused for the second model, so an element of model
            ' 2 takes the status of the first row with its id in any of the five sheets.
            Dim allelements2 As ICollection(Of Element) = allFilteredElements2.ToElements()

            'Set all parameters to Empty every time - This prevents and records that were modified but not flagged by Third Party software from being edited
            For Each e As Element In allelements2
                Dim publishedParams2 As ParameterSet = e.Parameters
                For Each p As Parameter In publishedParams2
                    If p.Definition.Name = "Delta Status" Then
                        Try
                            Dim parameterDelta As Parameter
                            parameterDelta = e.LookupParameter("Delta Status")
                            SetParameterValue(parameterDelta, "Empty")
                        Catch Ex As Exception
                        End Try
                    End If
                Next
            Next

            For Each e As Element In allelements2
                Dim publishedParams2 As ParameterSet = e.Parameters
                For Each p As Parameter In publishedParams2
                    If p.Definition.Name = "Delta Status" Then
                        Try
                            Dim parameterDelta As Parameter
                            parameterDelta = e.LookupParameter("Delta Status")
                            SetParameterValue(parameterDelta, keyDataList(lineNoList.IndexOf(e.Id.IntegerValue)))
                        Catch Ex As Exception
                        End Try
                    End If
                Next
            Next
            tCOPY2.Commit()

            '' Save as the model in the correct folder
            Dim uidoc3 As UIDocument = uiapp.OpenAndActivateDocument(SaveAsPath)
            uidoc1.Document.Close(True)
            uidoc2.Document.Close(True)

            ' Copy the outputs to the SaveAsPath
            Try
                ' Please do not remove/change the Try-Catch Block. It ensures compatability with MAC files (HFS)
                If My.Computer.FileSystem.FileExists(Compfile1_t.Replace(".tmp", ".rvt")) Then
                    My.Computer.FileSystem.DeleteFile(Compfile1_t.Replace(".tmp", ".rvt"))
                End If
                ' Any existing '_.rvt' output is deleted first so the rename below does not
                ' collide with it. Example: for C:\M\A.rvt, C:\M\A_.rvt is deleted and C:\M\A.rvt
                ' is copied, with overwrite, to C:\M\A_.tmp.
                My.Computer.FileSystem.CopyFile(compFile1, Compfile1_t, True)

                ' Please do not remove/change the Try-Catch Block. It ensures compatability with MAC files (HFS)
                If My.Computer.FileSystem.FileExists(Compfile2_t.Replace(".tmp", ".rvt")) Then
                    My.Computer.FileSystem.DeleteFile(Compfile2_t.Replace(".tmp", ".rvt"))
                End If
                My.Computer.FileSystem.CopyFile(compFile2, Compfile2_t, True)
            Catch
            End Try


            '' Rename the Output Comparison Model Files
            Dim Counter As Integer
            ' The loop retries every 0.5 s. After 61 failed attempts, about 30 s, it gives up and
            ' the command fails with nothing linked. RenameFile takes a bare file name, not a
            ' path; a file renamed by an earlier attempt is not renamed again.
            Dim Renamed As Boolean = False
            ' Renamed turns True only when both '.rvt' outputs exist, checked after each attempt;
            ' Counter starts at 0 as an unassigned Integer, and an exception from either rename
            ' just leads to another attempt.
            Do Until (Renamed = True)
                If Counter > 60 Then
                    MsgBox("ZALMETIX cannot write to the destination, please remove all non-project files and temporary files from the model folder.", MsgBoxStyle.Critical, "ZALMETIX")
                    Return Result.Failed
                End If
                System.Threading.Thread.Sleep(500)
                Counter += 1
                Try
                    If My.Computer.FileSystem.FileExists(Compfile1_t) Then My.Computer.FileSystem.RenameFile(Compfile1_t, System.IO.Path.GetFileName(Compfile1_t).Replace(".tmp", ".rvt"))
                    If My.Computer.FileSystem.FileExists(Compfile2_t) Then My.Computer.FileSystem.RenameFile(Compfile2_t, System.IO.Path.GetFileName(Compfile2_t).Replace(".tmp", ".rvt"))
                    If My.Computer.FileSystem.FileExists(Compfile1_t.Replace(".tmp", ".rvt")) Then
                        If My.Computer.FileSystem.FileExists(Compfile2_t.Replace(".tmp", ".rvt")) Then
                            Renamed = True
                        End If
                    End If
                Catch ex As Exception
                    Renamed = False
                End Try
            Loop

            ' The links go into the template-based document opened above, inside its own
            ' transaction.
            Dim tCOPY3 As Transaction = New Transaction(uidoc3.Document, "Link Delta")
            tCOPY3.Start()

            Try
                Dim TargetFileComp1 As String = Compfile1_t.Replace(".tmp", ".rvt")
                Dim mmpath1 As ModelPath = ModelPathUtils.ConvertUserVisiblePathToModelPath(TargetFileComp1)
                ' False makes the stored link path absolute rather than relative; each link type
                ' then gets one instance from RevitLinkInstance.Create.
                Dim rlop1 As RevitLinkOptions = New RevitLinkOptions(False)
                Dim rlt1 As RevitLinkLoadResult = RevitLinkType.Create(uidoc3.Document, mmpath1, rlop1)
                RevitLinkInstance.Create(uidoc3.Document, rlt1.ElementId)

                Dim TargetFileComp2 As String = Compfile2_t.Replace(".tmp", ".rvt")
                Dim mmpath2 As ModelPath = ModelPathUtils.ConvertUserVisiblePathToModelPath(TargetFileComp2)
                Dim rlop2 As RevitLinkOptions = New RevitLinkOptions(False)
                Dim rlt2 As RevitLinkLoadResult = RevitLinkType.Create(uidoc3.Document, mmpath2, rlop2)
                RevitLinkInstance.Create(uidoc3.Document, rlt2.ElementId)
            Catch ex As Exception
                ' A failure in either link shows the exception text, and the transaction is still
                ' committed, keeping any link made before the failure.
                MsgBox(ex.ToString())
            End Try


            tCOPY3.Commit()
            difView.GetLock()
            ' The workbook is saved under the lock so no other holder of the view can write to it
            ' during the save; a failed save still releases it.
            Try
                ' XLSPath receives the difference workbook in OpenXML format.
                difWb.SaveAs(XLSPath, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
            Finally
                difView.ReleaseLock()
            End Try

            ' Start Studying the Views
            Dim uiview As UIView = Nothing
            ' This zooms every open view of the new comparison project.
            Dim views As IList(Of UIView) = uidoc3.GetOpenUIViews()
            For Each uiview In views
                uiview.ZoomToFit()
            Next uiview

            Dim frmSelectorDialog As New frmSelector
            ' Show is modeless, so Execute returns Succeeded while the selector stays open.
            frmSelectorDialog.Show()

            Return Result.Succeeded
        End If
    End Function

    ''' <summary>
    ''' Saves the view's active workbook to wbName while holding the view lock, so no other lock
    ''' holder changes it mid-save; the Finally releases the lock even when SaveAs fails.
    ''' </summary>
    Public Sub SaveActiveWorkbook(ByRef WorkbookView As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal wbName As String)
        WorkbookView.GetLock()
        Try
            WorkbookView.ActiveWorkbook.SaveAs(wbName, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
        Finally
            WorkbookView.ReleaseLock()
        End Try
    End Sub
    ''' <summary>
    ''' For string values the display-string form is tried first, and when SetValueString accepts
    ''' the text nothing else runs. Otherwise the value is converted to the parameter's storage
    ''' type: text is parsed with the current culture for Double and Integer and as an integer id
    ''' for ElementId, and other values are converted. Storage type None writes nothing. Any
    ''' failure, including a Nothing value whose GetType throws, surfaces as 'Invalid Value Input!'.
    ''' </summary>
    Public Shared Sub SetParameterValue(ByVal p As Parameter, ByVal value As Object)
        Try

            ' The empty Then branch makes non-string values skip SetValueString and fall through
            ' to the Select.
            If Not value.GetType().Equals(GetType(String)) Then
            ElseIf p.SetValueString(TryCast(value, String)) Then
                Return
            End If

            ' Example: the string "3" on an Integer parameter, when SetValueString rejects it, is
            ' parsed to 3 and written with Set.
            Select Case p.StorageType
                Case StorageType.[Double]
                    If value.GetType().Equals(GetType(String)) Then
                        p.[Set](Double.Parse(TryCast(value, String)))
                    Else
                        p.[Set](Convert.ToDouble(value))
                    End If
                    Exit Select
                Case StorageType.[Integer]
                    If value.GetType().Equals(GetType(String)) Then
                        p.[Set](Integer.Parse(TryCast(value, String)))
                    Else
                        p.[Set](Convert.ToInt32(value))
                    End If
                    Exit Select
                Case StorageType.ElementId
                    If value.GetType().Equals(GetType(ElementId)) Then
                        p.[Set](TryCast(value, ElementId))
                    ElseIf value.GetType().Equals(GetType(String)) Then
                        p.[Set](New ElementId(Integer.Parse(TryCast(value, String))))
                    Else
                        p.[Set](New ElementId(Convert.ToInt32(value)))
                    End If
                    Exit Select
                Case StorageType.String
                    ' String storage takes ToString of any value, so a number reaches the
                    ' parameter as its text form.
                    p.[Set](value.ToString())
                    Exit Select
                Case Else
                    Exit Select

            End Select

        Catch ex As Exception
            Throw New Exception("Invalid Value Input!")
        End Try
    End Sub
    ''' <summary>
    ''' Points the application at the given file and opens it; the setting is application-wide, so
    ''' it holds for every open document, and Execute ignores the returned DefinitionFile.
    ''' </summary>
    Private Function SetAndOpenExternalSharedParamFile(ByVal app As Autodesk.Revit.ApplicationServices.Application, ByVal sharedParameterFile As String) As DefinitionFile
        app.SharedParametersFilename = sharedParameterFile
        Dim definitionFile As DefinitionFile = app.OpenSharedParameterFile()

        Return definitionFile
    End Function
    Public Shared Sub RawCreateProjectParameterFromExistingSharedParameter(ByVal app As Autodesk.Revit.ApplicationServices.Application, ByVal name As String, ByVal cats As CategorySet, ByVal group As BuiltInParameterGroup, ByVal inst As Boolean)
        ' Reads the shared parameter file currently set on the application, so
        ' SetAndOpenExternalSharedParamFile must have run first.
        Dim defFile As Autodesk.Revit.DB.DefinitionFile = app.OpenSharedParameterFile()
        If defFile Is Nothing Then
            Throw New Exception("No SharedParameter File!")
        End If
        ' Searches every group for definitions with exactly this name; when several match, the
        ' first one found is used.
        Dim defs As IEnumerable(Of Definition) =
                From dg As DefinitionGroup In
                     defFile.Groups
                     From d As Definition In
                     dg.Definitions
                 Where
                     d.Name = name
                 Select
                     d
        ' The query is never Nothing; Count runs it, and no match raises 'Invalid Name Input!'.
        If defs Is Nothing OrElse defs.Count() < 1 Then
            Throw New Exception("Invalid Name Input!")
        End If
        Dim def As ExternalDefinition = CType(defs.First(), ExternalDefinition)

        ' A type binding is built first and replaced by an instance binding when inst is True,
        ' which Execute always passes.
        Dim binding As Binding = app.Create.NewTypeBinding(cats)
        If inst Then
            binding = app.Create.NewInstanceBinding(cats)
        End If

        ' The binding goes into the application's active document, not into a document passed in,
        ' so the caller must activate the intended model beforehand and have a transaction started
        ' on it.
        Dim uidoc As UIDocument = New UIApplication(app).ActiveUIDocument
        Dim bmap As BindingMap = uidoc.Document.ParameterBindings
        bmap.Insert(def, binding, group)

    End Sub
End Class
