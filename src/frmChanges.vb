Imports System.IO
Imports Autodesk.Revit.UI
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports SpreadsheetGear

''' <summary>
''' The form runs one model comparison from its Shown event and then closes itself. It reads two
''' model paths from SharedParams and extracts walls, floors, structural columns, beams and
''' architectural columns from each model into two workbooks in WorkbookView1's set. It compares the
''' two by element id into a third workbook, then uses Button1 to Button3 to split each category's
''' results. At the end it passes the view to SharedParams.difView.
''' </summary>
Public Class frmChanges
    ''' <summary>
    ''' Shared, so every instance of the form sees one application object; each Load overwrites it
    ''' from c_cmdChangeManager.gvlf.globalapp. RunComparison reads it to open both models and to
    ''' fill the "Analysis by" cell on all three Info sheets.
    ''' </summary>
    Public Shared Rvtapp As Autodesk.Revit.UI.UIApplication
    ''' <summary>
    ''' Zero-based row index read by RibbonButton8_Click when the selection covers a single row. Row
    ''' 0 of every generated sheet is a header, so a value of 1 points at the first ID. It must
    ''' already hold the selected row when that button is clicked.
    ''' </summary>
    Public Shared CurrRow As Integer
    Public Shared CurrCol As Integer
    ''' <summary>
    ''' Shared selection range read by RibbonButton8_Click. When its RowCount is above 1, every
    ''' row's ID is copied; otherwise CurrRow is used instead. It must reflect the view's current
    ''' selection before that button runs.
    ''' </summary>
    Public Shared currRange As SpreadsheetGear.IRange
    Private GoMode As Boolean
    Private Sub frmChanges_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Load runs before Shown, so Rvtapp is set before RunComparison reads it.
        Rvtapp = c_cmdChangeManager.gvlf.globalapp
    End Sub
    Private Sub frmChanges_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

        ' Paints the form before RunComparison, which runs synchronously inside this handler until
        ' the form closes itself.
        Me.Refresh()
        ' Timer1 repaints every 250 ms and is stopped in FormClosing.
        Me.Timer1.Start()

        ' The Boolean result is not used. On failure RunComparison closes the models, releases its
        ' lock and rethrows, so the exception leaves this handler and the form stays open instead
        ' of closing itself.
        RunComparison(SharedParams.compFile1, SharedParams.compFile2)

    End Sub
    ''' <summary>
    ''' Returns True when the run completes; every failure that reaches the outer Catch is rethrown,
    ''' so the method never returns False. f1 must be the current model and f2 the earlier one,
    ''' since "new" and "removed" are reported from f1's side. The method blocks the UI thread for
    ''' the whole run.
    ''' </summary>
    Public Function RunComparison(f1 As String, f2 As String) As Boolean
        ' This lock is held for the whole run. ExtractToSheet and CreateNewSheet take and release
        ' it again inside, so their calls nest within this one and must stay balanced.
        Me.WorkbookView1.GetLock()

        ' The view's initial workbook becomes the current-version workbook, and its first sheet is
        ' renamed "Info".
        Dim currWB As SpreadsheetGear.IWorkbook = Me.WorkbookView1.ActiveWorkbook
        currWB.Worksheets(0).Name = "Info"
        ' Holds the previous-version workbook, first as the one created by Workbooks.Add and later
        ' as the same workbook looked up by its saved file name.
        Dim wb As SpreadsheetGear.IWorkbook
        ' A run that fails before the models are closed below closes them and releases the lock
        ' before the error goes on.
        Dim currDoc As Document = Nothing
        Dim prevDoc As Document = Nothing
        ' Declared before the Try, like currDoc and prevDoc, so the code after End Try can still
        ' select its sheets and hand the view on.
        Dim difWb As IWorkbook = Nothing
        ' The Catch at the end of this block handles nothing: it closes whichever models were
        ' opened, releases the outer lock and rethrows. Per-element and per-row Trys inside catch
        ' most failures before they get that far.
        Try

        ' Cells is the whole sheet as a zero-based range, so infoRNG(r, c) addresses row r, column
        ' c. The same indexing is used for every sheet in this method, which is why data rows
        ' start at 1 under a header in row 0.
        Dim infoRNG As SpreadsheetGear.IRange = currWB.Worksheets("Info").Cells

        infoRNG(0, 0).Value = "Delta Tools Model Comparison"
        infoRNG(1, 0).Value = "Date:"
        ' The date goes in as a date value, not text, unlike every cell written by ExtractToSheet.
        infoRNG(1, 1).Value = Date.Now
        infoRNG(2, 0).Value = "Analysis by:"
        infoRNG(2, 1).Value = Rvtapp.Application.Username
        infoRNG(3, 0).Value = "Current Version:"
        ' f1 is recorded as the current version and f2 as the previous one. "Added" and "removed"
        ' are judged from f1's point of view.
        infoRNG(4, 0).Value = f1
        infoRNG(5, 0).Value = "Previous Version:"
        infoRNG(6, 0).Value = f2

        ' One flag per category sheet for the current model, and a second set for the previous
        ' model's " 2" sheets below.
        Dim visited As Boolean
        Dim visitedFloors As Boolean
        Dim visitedSColumns As Boolean
        Dim visitedSBeams As Boolean
        Dim visitedAColumns As Boolean

        Dim visited2 As Boolean
        Dim visitedFloors2 As Boolean
        Dim visitedSColumns2 As Boolean
        Dim visitedSBeams2 As Boolean
        Dim visitedAColumns2 As Boolean

        ' f1 is the current version, and its rows go to the sheets ending in " 1" of currWB.
        ' Everything from here to the first SaveAs is repeated for f2 further down. Column
        ' positions must stay the same in both copies, in the headers written by CreateNewSheet,
        ' and in the indices read by the comparison.
        currDoc = Rvtapp.Application.OpenDocumentFile(f1)
        ' OfClass(Wall) returns only Wall instances, so the loop below can type its variable as
        ' Wall without a failed cast. ToElements turns the result into a list before the loop
        ' starts.
        Dim ec As FilteredElementCollector = New FilteredElementCollector(currDoc)
        Dim walls As IList(Of Element) = ec.OfClass(GetType(Wall)).ToElements()

        ' A category filter alone matches element types as well as instances. In the loops below,
        ' a type fails the Floor or FamilyInstance cast, a later member access on the Nothing
        ' result throws outside any inner Try, and the per-element Catch leaves it without a row.
        Dim floors As FilteredElementCollector = New FilteredElementCollector(currDoc).OfCategory(BuiltInCategory.OST_Floors)
        Dim scolumns As FilteredElementCollector = New FilteredElementCollector(currDoc).OfCategory(BuiltInCategory.OST_StructuralColumns)
        Dim sbeams As FilteredElementCollector = New FilteredElementCollector(currDoc).OfCategory(BuiltInCategory.OST_StructuralFraming)
        Dim acolumns As FilteredElementCollector = New FilteredElementCollector(currDoc).OfCategory(BuiltInCategory.OST_Columns)

        ' These flags are locals that start False on every call, so each category sheet is created
        ' exactly once per run.
        If Not visited Then
            CreateNewSheet(currWB, "Walls 1")
            visited = True
        End If

        ' Starts at 0 and is raised just before each element's writes, so the first element lands
        ' in row 1 under the header. It is reset to 0 before every later category and again before
        ' the second model.
        Dim rowCount As Integer

        For Each thisWall As Wall In walls

            ' A failure while this wall's values are gathered, before the first ExtractToSheet
            ' call, leaves no row. The Catch is empty, so such walls vanish from the sheet without
            ' any record.
            Try

                ' IntegerValue is the element's numeric id. As text it is the only key that pairs
                ' an element between the two models, so an element deleted and redrawn gets a new
                ' id and shows as one removed and one new.
                Dim id As String = thisWall.Id.IntegerValue.ToString

                Dim type As String = "Not Found"
                Dim height As String = "Not Found"
                Dim topLevel As String = "Not Found"
                ' Wall.Width is in feet, and the conversion stores millimetres. For example, 0.5
                ' ft becomes 152.4.
                Dim width As Double = UnitUtils.Convert(thisWall.Width, DisplayUnitType.DUT_DECIMAL_FEET, DisplayUnitType.DUT_MILLIMETERS)
                Dim matStr As String = ""
                Dim isStr As Boolean

                ' For a wall, Element.Name gives its type name, so swapping a wall to another type
                ' is reported as a Name change.
                type = thisWall.Name

                ' TryCast yields Nothing when LevelId does not name a Level. Unlike floors and
                ' columns, walls have no parameter fallback for their base level.
                Dim Level As Level = TryCast(currDoc.GetElement(thisWall.LevelId), Level)

                Dim topconst As Parameter
                topconst = thisWall.LookupParameter("Top Constraint")
                ' LookupParameter returns Nothing when the wall lacks the parameter. The resulting
                ' exception lands in the per-element Catch, and the wall gets no row.
                topLevel = topconst.AsValueString()

                ' Looked up like Top Constraint, so a wall without an "Unconnected Height"
                ' parameter is also left without a row.
                Dim uncon As Parameter = thisWall.LookupParameter("Unconnected Height")
                height = uncon.AsValueString()

                ' Material names are resolved with currDoc because an ElementId only identifies an
                ' element within its own document; the second extraction resolves them in prevDoc.
                If My.Settings.MaterialsCheck = True Then
                    Dim materials As ICollection(Of Autodesk.Revit.DB.ElementId)
                    ' False leaves out paint materials. Each name is prefixed with "|", so the
                    ' cell reads like "|Concrete|Steel". It is compared as exact text, in this
                    ' order.
                    materials = thisWall.GetMaterialIds(False)
                    Dim materialCount As Integer = materials.Count
                    For cnt As Integer = 0 To materialCount - 1 Step 1
                        Try
                            ' A material id that does not resolve to a Material gives Nothing from
                            ' TryCast, and .Name throws. The inner Catch then adds "Unknown" in
                            ' that slot, so the string keeps one entry per id, for example
                            ' "|Concrete|Unknown" for two ids.
                            matStr = matStr & "|" & (TryCast(currDoc.GetElement(materials(cnt)), Material)).Name
                        Catch ex As Exception
                            matStr = matStr & "|" & "Unknown"
                        End Try
                    Next
                Else
                    matStr = "N/A"
                End If

                ' Any usage other than NonBearing is recorded as structural.
                If thisWall.StructuralUsage = Autodesk.Revit.DB.Structure.StructuralWallUsage.NonBearing Then
                    isStr = False
                Else
                    isStr = True
                End If

                ' If no Solid turns up, "Not Found" is written here. Converting that text to
                ' Double in the comparison throws, so such a wall ends in failedRowList instead of
                ' on the Walls difference sheet.
                Dim faceArea As String = "Not Found"
                Dim edgeLen As String = ""

                Dim geom As GeometryElement
                ' Default Options are used for every element in both models, so the measured areas
                ' and edge lengths come from the same geometry settings.
                Dim options As Options = New Options()
                ' If get_Geometry gives Nothing, the For Each below throws and the wall is left
                ' without a row.
                geom = thisWall.get_Geometry(options)

                ' Only Solid objects contribute; other geometry objects are ignored. Edge lengths
                ' from all solids are appended in the order the API yields them, and the
                ' comparison depends on that order.
                For Each obj As GeometryObject In geom

                    Dim solid As Solid = TryCast(obj, Solid)
                    If Nothing IsNot solid Then
                        ' totArea restarts at 0 for each solid and faceArea is replaced each time.
                        ' The stored value is therefore the face area of the last solid yielded:
                        ' solids of 10 and 4 square feet give 4. Edge lengths, by contrast,
                        ' accumulate across all solids.
                        Dim totArea As Double = 0

                        For Each f As Autodesk.Revit.DB.Face In solid.Faces

                            totArea = totArea + f.Area

                        Next
                        ' ToString and the later Double conversion both follow the current
                        ' culture, so the value survives the round trip within one session.
                        faceArea = totArea.ToString

                        For Each edge As Autodesk.Revit.DB.Edge In solid.Edges
                            ' Each length in feet is followed by a comma, so a solid with edges of
                            ' 1.2 and 4.6 adds "1.2,4.6," and the string always ends in a comma
                            ' once an edge exists.
                            edgeLen = edgeLen & edge.ApproximateLength & ","
                        Next
                    End If
                Next

                ' Each component of the direction vector is scaled from feet to millimetres. A
                ' wall facing +Y is therefore stored as "0,304.8,0".
                Dim orient As String = UnitUtils.Convert(thisWall.Orientation.X, DisplayUnitType.DUT_DECIMAL_FEET, DisplayUnitType.DUT_MILLIMETERS) &
                    "," & UnitUtils.Convert(thisWall.Orientation.Y, DisplayUnitType.DUT_DECIMAL_FEET, DisplayUnitType.DUT_MILLIMETERS) &
                    "," & UnitUtils.Convert(thisWall.Orientation.Z, DisplayUnitType.DUT_DECIMAL_FEET, DisplayUnitType.DUT_MILLIMETERS)

                ' Any edge adds at least a digit and a comma, so fewer than two characters means
                ' no solid edge was found.
                If edgeLen.Length < 2 Then
                    edgeLen = "Not Found"
                End If

                ' Rows start at 1 because row 0 holds the headers from CreateNewSheet.
                rowCount = rowCount + 1
                ' Column 10 of the wall sheets has a header but is never written. The comparison
                ' reads edge lengths from column 11.
                ExtractToSheet(currWB, "Walls 1", rowCount, 0, id)
                ExtractToSheet(currWB, "Walls 1", rowCount, 1, type)
                ExtractToSheet(currWB, "Walls 1", rowCount, 2, Level.Name)
                ExtractToSheet(currWB, "Walls 1", rowCount, 3, topLevel)
                ExtractToSheet(currWB, "Walls 1", rowCount, 4, height)
                ' width.ToString keeps the full double. The comparison reads it back and snaps it
                ' to tp millimetres: with tp = 1, 152.4 becomes 152.
                ExtractToSheet(currWB, "Walls 1", rowCount, 5, width.ToString)
                ExtractToSheet(currWB, "Walls 1", rowCount, 6, matStr)
                ' Writes "True" or "False", the text the comparison later checks for a change of
                ' structural usage.
                ExtractToSheet(currWB, "Walls 1", rowCount, 7, isStr.ToString)
                ExtractToSheet(currWB, "Walls 1", rowCount, 8, faceArea)
                ExtractToSheet(currWB, "Walls 1", rowCount, 9, orient)
                ExtractToSheet(currWB, "Walls 1", rowCount, 11, edgeLen)
                ' The title bar serves as the progress display. Timer1's repaint keeps it visible
                ' while this loop blocks the UI thread.
                Me.Text = "Extracting Walls - " & rowCount

                ' Without an active licence, each category stops after 20 recorded rows. rowCount
                ' is increased before this test, so exactly 20 are written.
                If Not Licensing.ActiveLic Then
                    If rowCount = 20 Then
                        Exit For
                    End If
                End If

            Catch ex As Exception

            End Try
        Next

        ' Reset so the floors start at row 1 of their own sheet.
        rowCount = 0
        If Not visitedFloors Then
            CreateNewSheet(currWB, "Floors 1")
            visitedFloors = True
        End If

        For Each curEle As Element In floors

            Try

                ' Only elements whose category name is exactly "Floors" get a row. Anything else
                ' in the collector is passed over without a row or a count.
                If curEle.Category.Name = "Floors" Then

                    ' TryCast gives Nothing for anything that is not a Floor, such as a floor
                    ' type. The name Try then keeps "Not Found", and a later member access on
                    ' thisFloor outside any inner Try throws, so the element is left without a
                    ' row.
                    Dim thisFloor As Autodesk.Revit.DB.Floor = TryCast(curEle, Autodesk.Revit.DB.Floor)

                    Dim id As String = curEle.Id.IntegerValue.ToString
                    Dim name As String = "Not Found"
                    Dim level As String
                    Dim offset As String
                    Dim topElev As String
                    Dim botElev As String
                    Dim volume As String
                    Dim thickness As String = "Not Found"
                    Dim matStr As String = ""

                    Try
                        name = thisFloor.Name
                    Catch ex As Exception
                        ' do nothing

                    End Try

                    ' If LevelId does not resolve to a Level, the cast yields Nothing and .Name
                    ' throws. The display string of the "Level" parameter is used instead.
                    Try
                        Dim Lev As Level = TryCast(currDoc.GetElement(thisFloor.LevelId), Level)
                        level = Lev.Name
                    Catch ex As Exception
                        ' If this fallback lookup also fails, the exception escapes the Catch into
                        ' the per-element Catch and the floor is dropped.
                        Dim lvll As Autodesk.Revit.DB.Parameter = curEle.LookupParameter("Level")
                        level = lvll.AsValueString
                    End Try

                    ' A missing parameter gives Nothing here. Its AsValueString then throws inside
                    ' the Try below, and the field becomes "Not Found".
                    Dim off As Autodesk.Revit.DB.Parameter = thisFloor.LookupParameter("Height Offset From Level")
                    Try
                        offset = off.AsValueString
                    Catch ex As Exception
                        offset = "Not Found"
                    End Try

                    Dim top As Autodesk.Revit.DB.Parameter = thisFloor.LookupParameter("Elevation at Top")
                    Try
                        topElev = top.AsValueString

                    Catch ex As Exception
                        topElev = "Not Found"

                    End Try

                    Dim bot As Autodesk.Revit.DB.Parameter = thisFloor.LookupParameter("Elevation at Bottom")
                    Try
                        botElev = bot.AsValueString

                    Catch ex As Exception
                        botElev = "Not Found"

                    End Try

                    ' Volume has no fallback, so a missing Volume parameter drops the whole floor.
                    Dim vol As Autodesk.Revit.DB.Parameter = thisFloor.LookupParameter("Volume")
                    volume = vol.AsValueString

                    Dim thick As Autodesk.Revit.DB.Parameter = thisFloor.LookupParameter("Thickness")

                    Try
                        thickness = thick.AsValueString

                    Catch ex As Exception
                        thickness = "Not Found"
                    End Try

                    If My.Settings.MaterialsCheck = True Then
                        Dim materials As ICollection(Of Autodesk.Revit.DB.ElementId)
                        materials = thisFloor.GetMaterialIds(False)
                        Dim materialCount As Integer = materials.Count
                        For cnt As Integer = 0 To materialCount - 1 Step 1
                            Try
                                matStr = matStr & "|" & (TryCast(currDoc.GetElement(materials(cnt)), Material)).Name
                            Catch ex As Exception
                                matStr = matStr & "|" & "Unknown"
                            End Try
                        Next
                    Else
                        matStr = "N/A"
                    End If


                    Dim faceArea As String = "Not Found"
                    Dim edgeLen As String = ""

                    Dim geom As GeometryElement
                    Dim options As Autodesk.Revit.DB.Options = New Autodesk.Revit.DB.Options()
                    geom = thisFloor.get_Geometry(options)

                    For Each obj As GeometryObject In geom

                        Dim solid As Autodesk.Revit.DB.Solid = TryCast(obj, Autodesk.Revit.DB.Solid)
                        If Nothing IsNot solid Then
                            Dim totArea As Double = 0

                            For Each f As Autodesk.Revit.DB.Face In solid.Faces

                                totArea = totArea + f.Area

                            Next
                            faceArea = totArea.ToString

                            For Each edge As Autodesk.Revit.DB.Edge In solid.Edges
                                edgeLen = edgeLen & edge.ApproximateLength & ","
                            Next
                        End If
                    Next

                    If edgeLen.Length < 2 Then
                        edgeLen = "Not Found"
                    End If

                    ' For floors every value is gathered before this point, so a dropped floor
                    ' leaves no gap: the next floor that succeeds takes the next row.
                    rowCount = rowCount + 1

                    ExtractToSheet(currWB, "Floors 1", rowCount, 0, id)
                    ExtractToSheet(currWB, "Floors 1", rowCount, 1, name)
                    ExtractToSheet(currWB, "Floors 1", rowCount, 2, level)
                    ExtractToSheet(currWB, "Floors 1", rowCount, 3, offset)
                    ExtractToSheet(currWB, "Floors 1", rowCount, 4, topElev)
                    ExtractToSheet(currWB, "Floors 1", rowCount, 5, botElev)
                    ExtractToSheet(currWB, "Floors 1", rowCount, 6, volume)
                    ExtractToSheet(currWB, "Floors 1", rowCount, 7, thickness)
                    ExtractToSheet(currWB, "Floors 1", rowCount, 8, matStr)
                    ExtractToSheet(currWB, "Floors 1", rowCount, 9, faceArea)
                    ' Floors keep edge lengths in column 10, one place left of walls, because
                    ' their layout in CreateNewSheet has no unused column. The comparison reads
                    ' floors from column 10 for the same reason.
                    ExtractToSheet(currWB, "Floors 1", rowCount, 10, edgeLen)
                    Me.Text = "Extracting Floors - " & rowCount

                    If Not Licensing.ActiveLic Then
                        If rowCount = 20 Then
                            Exit For
                        End If
                    End If

                End If


            Catch ex As Exception

            End Try

        Next

        ' Reset so structural columns also start at row 1.
        rowCount = 0
        If Not visitedSColumns Then
            CreateNewSheet(currWB, "Structural Columns 1")
            visitedSColumns = True
        End If

        ' These are shared by the column and beam loops in both extractions, and are overwritten
        ' for each element.
        Dim location As Autodesk.Revit.DB.Location
        Dim locationPoint As Autodesk.Revit.DB.LocationPoint
        Dim locationCurve As Autodesk.Revit.DB.LocationCurve
        Dim startPt As XYZ
        Dim endPt As XYZ

        For Each curEle As Element In scolumns

            ' TryCast gives Nothing for elements that are not family instances. The first member
            ' access then throws into the per-element Catch.
            Dim thisColumn As Autodesk.Revit.DB.FamilyInstance = TryCast(curEle, Autodesk.Revit.DB.FamilyInstance)

            Try
                Dim id As String = curEle.Id.IntegerValue.ToString
                Dim name As String = thisColumn.Name
                Dim level As String
                Dim baseOffset As String
                Dim topLevel As String
                Dim topOffset As String
                Dim volume As String
                Dim param As Autodesk.Revit.DB.Parameter
                Dim matStr As String = ""

                Dim edgeLen As String = ""

                ' The level comes from LevelId first and from the "Base Level" parameter second.
                ' If both fail, the exception leaves this Catch and the column is dropped.
                ' Architectural columns keep "None" instead.
                Try
                    Dim Lvl As Level = TryCast(currDoc.GetElement(thisColumn.LevelId), Level)
                    level = Lvl.Name
                Catch ex As Exception
                    param = curEle.LookupParameter("Base Level")
                    level = param.AsValueString

                End Try

                ' None of these three lookups has a fallback, so a column lacking "Base Offset",
                ' "Top Level" or "Top Offset" gets no row.
                param = curEle.LookupParameter("Base Offset")
                baseOffset = param.AsValueString

                param = curEle.LookupParameter("Top Level")
                topLevel = param.AsValueString

                param = curEle.LookupParameter("Top Offset")
                topOffset = param.AsValueString

                location = thisColumn.Location
                ' locationPoint is assigned by implicit conversion. A column whose location is not
                ' a point throws here and gets no row.
                locationPoint = location

                param = curEle.LookupParameter("Volume")
                volume = param.AsValueString

                If My.Settings.MaterialsCheck = True Then
                    Dim materials As ICollection(Of Autodesk.Revit.DB.ElementId)
                    materials = thisColumn.GetMaterialIds(False)
                    Dim materialCount As Integer = materials.Count
                    For cnt As Integer = 0 To materialCount - 1 Step 1
                        Try
                            matStr = matStr & "|" & (TryCast(currDoc.GetElement(materials(cnt)), Material)).Name
                        Catch ex As Exception
                            matStr = matStr & "|" & "Unknown"
                        End Try
                    Next
                Else
                    matStr = "N/A"
                End If

                Dim geom As GeometryElement
                Dim options As Autodesk.Revit.DB.Options = New Autodesk.Revit.DB.Options()
                geom = thisColumn.get_Geometry(options)

                ' Columns record only edge lengths and no face area, so their sheet ends at column
                ' 9, with edge lengths there.
                For Each obj As GeometryObject In geom

                    Dim solid As Autodesk.Revit.DB.Solid = TryCast(obj, Autodesk.Revit.DB.Solid)
                    If Nothing IsNot solid Then
                        For Each edge As Autodesk.Revit.DB.Edge In solid.Edges
                            edgeLen = edgeLen & edge.ApproximateLength & ","
                        Next
                    End If
                Next

                If edgeLen.Length < 2 Then
                    edgeLen = "Not Found"
                End If

                rowCount = rowCount + 1

                ExtractToSheet(currWB, "Structural Columns 1", rowCount, 0, id)
                ExtractToSheet(currWB, "Structural Columns 1", rowCount, 1, name)
                ExtractToSheet(currWB, "Structural Columns 1", rowCount, 2, level)
                ExtractToSheet(currWB, "Structural Columns 1", rowCount, 3, baseOffset)
                ExtractToSheet(currWB, "Structural Columns 1", rowCount, 4, topLevel)
                ExtractToSheet(currWB, "Structural Columns 1", rowCount, 5, topOffset)
                ' Coordinates are raw internal units (feet), written as text and later compared as
                ' exact text.
                ExtractToSheet(currWB, "Structural Columns 1", rowCount, 6, locationPoint.Point.X & "," & locationPoint.Point.Y & "," & locationPoint.Point.Z)
                ExtractToSheet(currWB, "Structural Columns 1", rowCount, 7, volume)
                ExtractToSheet(currWB, "Structural Columns 1", rowCount, 8, matStr)
                ExtractToSheet(currWB, "Structural Columns 1", rowCount, 9, edgeLen)
                Me.Text = "Extracting Columns - " & rowCount

                If Not Licensing.ActiveLic Then
                    If rowCount = 20 Then
                        Exit For
                    End If
                End If

            Catch ex As Exception

            End Try

        Next

        rowCount = 0
        If Not visitedSBeams Then
            CreateNewSheet(currWB, "Structural Beams 1")
            visitedSBeams = True
        End If

        For Each curEle As Element In sbeams

            ' Every family instance in the structural framing category goes through this beam
            ' path. Anything else in that category fails the cast and is dropped.
            Dim thisBeam As Autodesk.Revit.DB.FamilyInstance = TryCast(curEle, Autodesk.Revit.DB.FamilyInstance)

            Try
                Dim id As String = curEle.Id.IntegerValue.ToString
                Dim name As String = thisBeam.Name
                Dim matStr As String = ""
                Dim BaseLevel As String
                Dim startOffset As String
                Dim endOffset As String
                Dim topElev As String
                Dim botElev As String
                Dim rotation As String
                Dim length As String
                Dim volume As String

                Dim param As Autodesk.Revit.DB.Parameter
                Try
                    ' A missing reference level becomes "Unobtainable" instead of dropping the
                    ' beam. None of the parameters below has a fallback.
                    param = curEle.LookupParameter("Reference Level")
                    BaseLevel = param.AsValueString

                Catch ex As Exception
                    BaseLevel = "Unobtainable"
                End Try

                param = curEle.LookupParameter("Start Level Offset")
                startOffset = param.AsValueString

                param = curEle.LookupParameter("End Level Offset")
                endOffset = param.AsValueString

                param = curEle.LookupParameter("Elevation at Top")
                topElev = param.AsValueString

                param = curEle.LookupParameter("Elevation at Bottom")
                botElev = param.AsValueString

                param = curEle.LookupParameter("Cross-Section Rotation")
                rotation = param.AsValueString

                param = curEle.LookupParameter("Length")
                ' The comparison converts this display text to Double. Text that does not read as
                ' a number gives a "Problem: Length!" entry rather than a dropped row.
                length = param.AsValueString

                param = curEle.LookupParameter("Volume")
                volume = param.AsValueString

                If My.Settings.MaterialsCheck = True Then
                    Dim materials As ICollection(Of Autodesk.Revit.DB.ElementId)
                    materials = thisBeam.GetMaterialIds(False)
                    Dim materialCount As Integer = materials.Count
                    For cnt As Integer = 0 To materialCount - 1 Step 1
                        Try
                            matStr = matStr & "|" & (TryCast(currDoc.GetElement(materials(cnt)), Material)).Name
                        Catch ex As Exception
                            matStr = matStr & "|" & "Unknown"
                        End Try
                    Next
                Else
                    matStr = "N/A"
                End If

                Dim StartEnd As String = ""
                ' A beam whose location is not a curve gives Nothing here and is skipped when
                ' Curve is read.
                locationCurve = TryCast(thisBeam.Location, Autodesk.Revit.DB.LocationCurve)
                Dim curve As Curve = locationCurve.Curve
                ' End point 0 is the curve's start and 1 its end. The same beam with its curve
                ' reversed therefore gives a different six-number string and is reported as
                ' changed.
                startPt = curve.GetEndPoint(0)
                endPt = curve.GetEndPoint(1)

                ' Six numbers: start X, Y, Z, then end X, Y, Z, in internal units. The comparison
                ' splits them on commas and snaps each one to tp.
                StartEnd = startPt.X & "," & startPt.Y & "," & startPt.Z & "," &
                    endPt.X & "," & endPt.Y & "," & endPt.Z
                If StartEnd.Length < 1 Then
                    StartEnd = "Not Found"
                End If

                rowCount = rowCount + 1

                ExtractToSheet(currWB, "Structural Beams 1", rowCount, 0, id)
                ExtractToSheet(currWB, "Structural Beams 1", rowCount, 1, name)
                ExtractToSheet(currWB, "Structural Beams 1", rowCount, 2, BaseLevel)
                ExtractToSheet(currWB, "Structural Beams 1", rowCount, 3, startOffset)
                ExtractToSheet(currWB, "Structural Beams 1", rowCount, 4, endOffset)
                ExtractToSheet(currWB, "Structural Beams 1", rowCount, 5, topElev)
                ExtractToSheet(currWB, "Structural Beams 1", rowCount, 6, botElev)
                ExtractToSheet(currWB, "Structural Beams 1", rowCount, 7, rotation)
                ExtractToSheet(currWB, "Structural Beams 1", rowCount, 8, length)
                ExtractToSheet(currWB, "Structural Beams 1", rowCount, 9, volume)
                ExtractToSheet(currWB, "Structural Beams 1", rowCount, 10, matStr)
                ExtractToSheet(currWB, "Structural Beams 1", rowCount, 11, StartEnd)
                Me.Text = "Extracting Beams - " & rowCount

                If Not Licensing.ActiveLic Then
                    If rowCount = 20 Then
                        Exit For
                    End If
                End If

            Catch ex As Exception

            End Try
        Next

        rowCount = 0
        If Not visitedAColumns Then
            CreateNewSheet(currWB, "Arch Columns 1")
            visitedAColumns = True
        End If

        ' Reuses the location variables declared for structural columns; each element overwrites
        ' them before they are read.
        For Each curEle As Element In acolumns

            Dim thisColumn As Autodesk.Revit.DB.FamilyInstance = TryCast(curEle, Autodesk.Revit.DB.FamilyInstance)

            Try
                Dim id As String = curEle.Id.IntegerValue.ToString
                Dim name As String = thisColumn.Name
                Dim matStr As String = ""
                ' Both level lookups below may fail without raising an error, in which case this
                ' default is kept.
                Dim level As String = "None"
                Dim baseOffset As String
                Dim topLevel As String
                Dim topOffset As String
                Dim volume As String
                Dim param As Autodesk.Revit.DB.Parameter

                Dim edgeLen As String = ""

                Dim Lvl As Level

                Try
                    Lvl = TryCast(currDoc.GetElement(thisColumn.LevelId), Level)
                    level = Lvl.Name
                Catch ex As Exception
                    Try
                        param = curEle.LookupParameter("Base Level")
                        level = param.AsValueString

                    Catch exxx As Exception

                    End Try

                End Try

                ' In VB a Nothing string also equals "", so a missing display value also becomes
                ' "None".
                If level = "" Then
                    level = "None"
                End If

                ' Only the level has a quiet fallback here. These lookups, like Volume below,
                ' throw when the parameter is missing and drop the column.
                param = curEle.LookupParameter("Base Offset")
                baseOffset = param.AsValueString

                param = curEle.LookupParameter("Top Level")
                topLevel = param.AsValueString

                param = curEle.LookupParameter("Top Offset")
                topOffset = param.AsValueString

                location = thisColumn.Location
                locationPoint = location

                param = curEle.LookupParameter("Volume")
                volume = param.AsValueString

                If My.Settings.MaterialsCheck = True Then
                    Dim materials As ICollection(Of Autodesk.Revit.DB.ElementId)
                    materials = thisColumn.GetMaterialIds(False)
                    Dim materialCount As Integer = materials.Count
                    For cnt As Integer = 0 To materialCount - 1 Step 1
                        Try
                            matStr = matStr & "|" & (TryCast(currDoc.GetElement(materials(cnt)), Material)).Name
                        Catch ex As Exception
                            matStr = matStr & "|" & "Unknown"
                        End Try
                    Next
                Else
                    matStr = "N/A"
                End If

                Dim geom As GeometryElement
                Dim options As Autodesk.Revit.DB.Options = New Autodesk.Revit.DB.Options()
                geom = thisColumn.get_Geometry(options)

                For Each obj As GeometryObject In geom

                    Dim solid As Autodesk.Revit.DB.Solid = TryCast(obj, Autodesk.Revit.DB.Solid)
                    If Nothing IsNot solid Then
                        For Each edge As Autodesk.Revit.DB.Edge In solid.Edges
                            edgeLen = edgeLen & edge.ApproximateLength & ","
                        Next
                    End If
                Next

                If edgeLen.Length < 2 Then
                    edgeLen = "Not Found"
                End If

                rowCount = rowCount + 1

                ExtractToSheet(currWB, "Arch Columns 1", rowCount, 0, id)
                ExtractToSheet(currWB, "Arch Columns 1", rowCount, 1, name)
                ExtractToSheet(currWB, "Arch Columns 1", rowCount, 2, level)
                ExtractToSheet(currWB, "Arch Columns 1", rowCount, 3, baseOffset)
                ExtractToSheet(currWB, "Arch Columns 1", rowCount, 4, topLevel)
                ExtractToSheet(currWB, "Arch Columns 1", rowCount, 5, topOffset)
                ExtractToSheet(currWB, "Arch Columns 1", rowCount, 6, locationPoint.Point.X & "," & locationPoint.Point.Y & "," & locationPoint.Point.Z)
                ExtractToSheet(currWB, "Arch Columns 1", rowCount, 7, volume)
                ExtractToSheet(currWB, "Arch Columns 1", rowCount, 8, matStr)
                ExtractToSheet(currWB, "Arch Columns 1", rowCount, 9, edgeLen)
                Me.Text = "Extracting Architectural Columns - " & rowCount

                If Not Licensing.ActiveLic Then
                    If rowCount = 20 Then
                        Exit For
                    End If
                End If

            Catch ex As Exception

            End Try

        Next

        ' This file name is the key that the by-name lookup after the second extraction relies on.
        currWB.SaveAs(Path.GetTempPath & "Current Model.xlsx", FileFormat.OpenXMLWorkbook)

        ' The second model is opened only after the first extraction has been saved. Both models
        ' then stay open until the run ends, when they are closed together.
        prevDoc = Rvtapp.Application.OpenDocumentFile(f2)

        ' The previous version goes into a new workbook in the same workbook set. Both extractions
        ' and the difference workbook therefore share one set and one lock.
        wb = Me.WorkbookView1.ActiveWorkbookSet.Workbooks.Add()
        ' The same "Info" name is used as in currWB, so each extraction workbook starts with an
        ' Info sheet followed by its five category sheets.
        wb.Worksheets(0).Name = "Info"

        visited = True

        ' The previous-version workbook gets its own Info header with the same two paths, so each
        ' saved temp file carries the same description of the run.
        Dim infoRNG2 As SpreadsheetGear.IRange = wb.Worksheets("Info").Cells

        infoRNG2(0, 0).Value = "Delta Tools Model Comparison"
        infoRNG2(1, 0).Value = "Date:"
        infoRNG2(1, 1).Value = Date.Now
        infoRNG2(2, 0).Value = "Analysis by:"
        infoRNG2(2, 1).Value = Rvtapp.Application.Username
        infoRNG2(3, 0).Value = "Current Version:"
        infoRNG2(4, 0).Value = f1
        infoRNG2(5, 0).Value = "Previous Version:"
        infoRNG2(6, 0).Value = f2

        ' From here the f2 extraction repeats the f1 steps against prevDoc and writes sheets ending
        ' in " 2". Any change to columns, fallbacks or the licence limit above must be repeated
        ' here.
        ec = New FilteredElementCollector(prevDoc)
        walls = ec.OfClass(GetType(Wall)).ToElements()

        floors = New FilteredElementCollector(prevDoc).OfCategory(BuiltInCategory.OST_Floors)
        scolumns = New FilteredElementCollector(prevDoc).OfCategory(BuiltInCategory.OST_StructuralColumns)
        sbeams = New FilteredElementCollector(prevDoc).OfCategory(BuiltInCategory.OST_StructuralFraming)
        acolumns = New FilteredElementCollector(prevDoc).OfCategory(BuiltInCategory.OST_Columns)

        ' rowCount still holds the last architectural column count from the first model, so it is
        ' reset before the second model's walls.
        rowCount = 0
        If Not visited2 Then
            CreateNewSheet(wb, "Walls 2")
            visited2 = True
        End If

        For Each thisWall As Wall In walls

            Try

                ' Pairing by id assumes f1 and f2 are versions of the same model, where an element
                ' keeps its id between saves.
                Dim id As String = thisWall.Id.IntegerValue.ToString

                Dim type As String = "Not Found"
                Dim height As String = "Not Found"
                Dim topLevel As String = "Not Found"
                Dim width As Double = UnitUtils.Convert(thisWall.Width, DisplayUnitType.DUT_DECIMAL_FEET, DisplayUnitType.DUT_MILLIMETERS)
                Dim matStr As String = ""
                Dim isStr As Boolean

                type = thisWall.Name

                ' Levels here, and materials below, are resolved in prevDoc, because ids taken
                ' from f2's elements only mean something in that document.
                Dim Level As Level = TryCast(prevDoc.GetElement(thisWall.LevelId), Level)

                Dim topconst As Parameter
                topconst = thisWall.LookupParameter("Top Constraint")
                topLevel = topconst.AsValueString()

                Dim uncon As Parameter = thisWall.LookupParameter("Unconnected Height")
                height = uncon.AsValueString()

                If My.Settings.MaterialsCheck = True Then
                    Dim materials As ICollection(Of Autodesk.Revit.DB.ElementId)
                    materials = thisWall.GetMaterialIds(False)
                    Dim materialCount As Integer = materials.Count
                    For cnt As Integer = 0 To materialCount - 1 Step 1
                        Try
                            matStr = matStr & "|" & (TryCast(prevDoc.GetElement(materials(cnt)), Material)).Name
                        Catch ex As Exception
                            matStr = matStr & "|" & "Unknown"
                        End Try
                    Next
                Else
                    matStr = "N/A"
                End If

                If thisWall.StructuralUsage = Autodesk.Revit.DB.Structure.StructuralWallUsage.NonBearing Then
                    isStr = False
                Else
                    isStr = True
                End If

                Dim faceArea As String = "Not Found"
                Dim edgeLen As String = ""

                Dim geom As GeometryElement
                Dim options As Options = New Options()
                geom = thisWall.get_Geometry(options)

                For Each obj As GeometryObject In geom

                    Dim solid As Solid = TryCast(obj, Solid)
                    If Nothing IsNot solid Then
                        Dim totArea As Double = 0

                        For Each f As Autodesk.Revit.DB.Face In solid.Faces

                            totArea = totArea + f.Area

                        Next
                        faceArea = totArea.ToString

                        For Each edge As Autodesk.Revit.DB.Edge In solid.Edges
                            edgeLen = edgeLen & edge.ApproximateLength & ","
                        Next
                    End If
                Next

                Dim orient As String = UnitUtils.Convert(thisWall.Orientation.X, DisplayUnitType.DUT_DECIMAL_FEET, DisplayUnitType.DUT_MILLIMETERS) &
                    "," & UnitUtils.Convert(thisWall.Orientation.Y, DisplayUnitType.DUT_DECIMAL_FEET, DisplayUnitType.DUT_MILLIMETERS) &
                    "," & UnitUtils.Convert(thisWall.Orientation.Z, DisplayUnitType.DUT_DECIMAL_FEET, DisplayUnitType.DUT_MILLIMETERS)

                If edgeLen.Length < 2 Then
                    edgeLen = "Not Found"
                End If

                rowCount = rowCount + 1
                ExtractToSheet(wb, "Walls 2", rowCount, 0, id)
                ExtractToSheet(wb, "Walls 2", rowCount, 1, type)
                ExtractToSheet(wb, "Walls 2", rowCount, 2, Level.Name)
                ExtractToSheet(wb, "Walls 2", rowCount, 3, topLevel)
                ExtractToSheet(wb, "Walls 2", rowCount, 4, height)
                ExtractToSheet(wb, "Walls 2", rowCount, 5, width.ToString)
                ExtractToSheet(wb, "Walls 2", rowCount, 6, matStr)
                ExtractToSheet(wb, "Walls 2", rowCount, 7, isStr.ToString)
                ExtractToSheet(wb, "Walls 2", rowCount, 8, faceArea)
                ExtractToSheet(wb, "Walls 2", rowCount, 9, orient)
                ExtractToSheet(wb, "Walls 2", rowCount, 11, edgeLen)
                ' Both extractions use the same title text, so the progress count visibly starts
                ' again from 1 when the second model begins.
                Me.Text = "Extracting Walls - " & rowCount

                If Not Licensing.ActiveLic Then
                    If rowCount = 20 Then
                        Exit For
                    End If
                End If

            Catch ex As Exception

            End Try
        Next

        rowCount = 0
        If Not visitedFloors2 Then
            CreateNewSheet(wb, "Floors 2")
            visitedFloors2 = True
        End If

        ' floors was rebound to a prevDoc collector above, so this loop sees only f2's elements.
        For Each curEle As Element In floors

            Try

                If curEle.Category.Name = "Floors" Then

                    Dim thisFloor As Autodesk.Revit.DB.Floor = TryCast(curEle, Autodesk.Revit.DB.Floor)

                    Dim id As String = curEle.Id.IntegerValue.ToString
                    Dim name As String = "Not Found"
                    Dim level As String
                    Dim offset As String
                    Dim topElev As String
                    Dim botElev As String
                    Dim volume As String
                    Dim thickness As String = "Not Found"
                    Dim matStr As String = ""

                    Try
                        name = thisFloor.Name
                    Catch ex As Exception
                        ' do nothing

                    End Try

                    Try
                        ' LevelId is resolved in prevDoc; resolving it in currDoc would look up an
                        ' unrelated element or nothing.
                        Dim Lev As Level = TryCast(prevDoc.GetElement(thisFloor.LevelId), Level)
                        level = Lev.Name
                    Catch ex As Exception
                        Dim lvl As Autodesk.Revit.DB.Parameter = curEle.LookupParameter("Level")
                        ' Same fallback as in the current-version floors: the "Level" parameter's
                        ' display string is used when LevelId gives no Level.
                        level = lvl.AsValueString()

                    End Try

                    Dim off As Autodesk.Revit.DB.Parameter = thisFloor.LookupParameter("Height Offset From Level")
                    Try
                        offset = off.AsValueString

                    Catch ex As Exception
                        offset = "Not Found"

                    End Try

                    Dim top As Autodesk.Revit.DB.Parameter = thisFloor.LookupParameter("Elevation at Top")
                    Try
                        topElev = top.AsValueString

                    Catch ex As Exception
                        topElev = "Not Found"

                    End Try

                    Dim bot As Autodesk.Revit.DB.Parameter = thisFloor.LookupParameter("Elevation at Bottom")
                    Try
                        botElev = bot.AsValueString

                    Catch ex As Exception
                        botElev = "Not Found"

                    End Try

                    Dim vol As Autodesk.Revit.DB.Parameter = thisFloor.LookupParameter("Volume")
                    volume = vol.AsValueString

                    Dim thick As Autodesk.Revit.DB.Parameter = thisFloor.LookupParameter("Thickness")

                    Try
                        thickness = thick.AsValueString

                    Catch ex As Exception
                        thickness = "Not Found"
                    End Try

                    If My.Settings.MaterialsCheck = True Then
                        Dim materials As ICollection(Of Autodesk.Revit.DB.ElementId)
                        materials = thisFloor.GetMaterialIds(False)
                        Dim materialCount As Integer = materials.Count
                        For cnt As Integer = 0 To materialCount - 1 Step 1
                            Try
                                matStr = matStr & "|" & (TryCast(prevDoc.GetElement(materials(cnt)), Material)).Name
                            Catch ex As Exception
                                matStr = matStr & "|" & "Unknown"
                            End Try
                        Next
                    Else
                        matStr = "N/A"
                    End If


                    Dim faceArea As String = "Not Found"
                    Dim edgeLen As String = ""


                    Dim geom As GeometryElement
                    Dim options As Autodesk.Revit.DB.Options = New Autodesk.Revit.DB.Options()
                    geom = thisFloor.get_Geometry(options)

                    For Each obj As GeometryObject In geom

                        Dim solid As Autodesk.Revit.DB.Solid = TryCast(obj, Autodesk.Revit.DB.Solid)
                        If Nothing IsNot solid Then
                            Dim totArea As Double = 0

                            For Each f As Autodesk.Revit.DB.Face In solid.Faces

                                totArea = totArea + f.Area

                            Next
                            faceArea = totArea.ToString

                            For Each edge As Autodesk.Revit.DB.Edge In solid.Edges
                                edgeLen = edgeLen & edge.ApproximateLength & ","
                            Next
                        End If
                    Next

                    If edgeLen.Length < 2 Then
                        edgeLen = "Not Found"
                    End If

                    rowCount = rowCount + 1

                    ' These writes mirror the Floors 1 columns index for index, so the comparison
                    ' can read both sheets with the same column numbers.
                    ExtractToSheet(wb, "Floors 2", rowCount, 0, id)
                    ExtractToSheet(wb, "Floors 2", rowCount, 1, name)
                    ExtractToSheet(wb, "Floors 2", rowCount, 2, level)
                    ExtractToSheet(wb, "Floors 2", rowCount, 3, offset)
                    ExtractToSheet(wb, "Floors 2", rowCount, 4, topElev)
                    ExtractToSheet(wb, "Floors 2", rowCount, 5, botElev)
                    ExtractToSheet(wb, "Floors 2", rowCount, 6, volume)
                    ExtractToSheet(wb, "Floors 2", rowCount, 7, thickness)
                    ExtractToSheet(wb, "Floors 2", rowCount, 8, matStr)
                    ExtractToSheet(wb, "Floors 2", rowCount, 9, faceArea)
                    ExtractToSheet(wb, "Floors 2", rowCount, 10, edgeLen)
                    Me.Text = "Extracting Floors - " & rowCount

                    If Not Licensing.ActiveLic Then
                        If rowCount = 20 Then
                            Exit For
                        End If
                    End If

                End If


            Catch ex As Exception

            End Try

        Next


        rowCount = 0
        If Not visitedSColumns2 Then
            CreateNewSheet(wb, "Structural Columns 2")
            visitedSColumns2 = True
        End If

        For Each curEle As Element In scolumns

            Dim thisColumn As Autodesk.Revit.DB.FamilyInstance = TryCast(curEle, Autodesk.Revit.DB.FamilyInstance)

            Try

                Dim id As String = curEle.Id.IntegerValue.ToString
                Dim name As String = thisColumn.Name
                Dim level As String
                Dim baseOffset As String
                Dim topLevel As String
                Dim topOffset As String
                Dim volume As String
                Dim param As Autodesk.Revit.DB.Parameter
                Dim matStr As String = ""

                Dim edgeLen As String = ""

                Try
                    Dim Lvl As Level = TryCast(prevDoc.GetElement(thisColumn.LevelId), Level)
                    level = Lvl.Name
                Catch ex As Exception
                    param = curEle.LookupParameter("Base Level")
                    level = param.AsValueString

                End Try

                param = curEle.LookupParameter("Base Offset")
                baseOffset = param.AsValueString

                param = curEle.LookupParameter("Top Level")
                topLevel = param.AsValueString

                param = curEle.LookupParameter("Top Offset")
                topOffset = param.AsValueString

                location = thisColumn.Location
                ' As in the first extraction, a column without a point location throws here and
                ' gets no row.
                locationPoint = location

                param = curEle.LookupParameter("Volume")
                volume = param.AsValueString

                If My.Settings.MaterialsCheck = True Then
                    Dim materials As ICollection(Of Autodesk.Revit.DB.ElementId)
                    materials = thisColumn.GetMaterialIds(False)
                    Dim materialCount As Integer = materials.Count
                    For cnt As Integer = 0 To materialCount - 1 Step 1
                        Try
                            matStr = matStr & "|" & (TryCast(prevDoc.GetElement(materials(cnt)), Material)).Name
                        Catch ex As Exception
                            matStr = matStr & "|" & "Unknown"
                        End Try
                    Next
                Else
                    matStr = "N/A"
                End If

                Dim geom As GeometryElement
                Dim options As Autodesk.Revit.DB.Options = New Autodesk.Revit.DB.Options()
                geom = thisColumn.get_Geometry(options)

                For Each obj As GeometryObject In geom

                    Dim solid As Autodesk.Revit.DB.Solid = TryCast(obj, Autodesk.Revit.DB.Solid)
                    If Nothing IsNot solid Then
                        For Each edge As Autodesk.Revit.DB.Edge In solid.Edges
                            edgeLen = edgeLen & edge.ApproximateLength & ","
                        Next
                    End If
                Next

                If edgeLen.Length < 2 Then
                    edgeLen = "Not Found"
                End If

                rowCount = rowCount + 1

                ExtractToSheet(wb, "Structural Columns 2", rowCount, 0, id)
                ExtractToSheet(wb, "Structural Columns 2", rowCount, 1, name)
                ExtractToSheet(wb, "Structural Columns 2", rowCount, 2, level)
                ExtractToSheet(wb, "Structural Columns 2", rowCount, 3, baseOffset)
                ExtractToSheet(wb, "Structural Columns 2", rowCount, 4, topLevel)
                ExtractToSheet(wb, "Structural Columns 2", rowCount, 5, topOffset)
                ' Coordinates use the same formatting as in Structural Columns 1, so an unmoved
                ' column gives identical text in both sheets.
                ExtractToSheet(wb, "Structural Columns 2", rowCount, 6, locationPoint.Point.X & "," & locationPoint.Point.Y & "," & locationPoint.Point.Z)
                ExtractToSheet(wb, "Structural Columns 2", rowCount, 7, volume)
                ExtractToSheet(wb, "Structural Columns 2", rowCount, 8, matStr)
                ExtractToSheet(wb, "Structural Columns 2", rowCount, 9, edgeLen)
                Me.Text = "Extracting Columns - " & rowCount

                If Not Licensing.ActiveLic Then
                    If rowCount = 20 Then
                        Exit For
                    End If
                End If

            Catch ex As Exception

            End Try

        Next

        rowCount = 0
        If Not visitedSBeams2 Then
            CreateNewSheet(wb, "Structural Beams 2")
            visitedSBeams2 = True
        End If

        For Each curEle As Element In sbeams

            Dim thisBeam As Autodesk.Revit.DB.FamilyInstance = TryCast(curEle, Autodesk.Revit.DB.FamilyInstance)

            Try
                Dim id As String = curEle.Id.IntegerValue.ToString
                Dim name As String = thisBeam.Name
                Dim matStr As String = ""
                Dim BaseLevel As String
                Dim startOffset As String
                Dim endOffset As String
                Dim topElev As String
                Dim botElev As String
                Dim rotation As String
                Dim length As String
                Dim volume As String

                Dim param As Autodesk.Revit.DB.Parameter
                Try
                    param = curEle.LookupParameter("Reference Level")
                    BaseLevel = param.AsValueString

                Catch ex As Exception
                    BaseLevel = "Unobtainable"
                End Try

                param = curEle.LookupParameter("Start Level Offset")
                startOffset = param.AsValueString

                param = curEle.LookupParameter("End Level Offset")
                endOffset = param.AsValueString

                param = curEle.LookupParameter("Elevation at Top")
                topElev = param.AsValueString

                param = curEle.LookupParameter("Elevation at Bottom")
                botElev = param.AsValueString

                param = curEle.LookupParameter("Cross-Section Rotation")
                rotation = param.AsValueString

                param = curEle.LookupParameter("Length")
                length = param.AsValueString

                param = curEle.LookupParameter("Volume")
                volume = param.AsValueString

                If My.Settings.MaterialsCheck = True Then
                    Dim materials As ICollection(Of Autodesk.Revit.DB.ElementId)
                    materials = thisBeam.GetMaterialIds(False)
                    Dim materialCount As Integer = materials.Count
                    For cnt As Integer = 0 To materialCount - 1 Step 1
                        Try
                            matStr = matStr & "|" & (TryCast(prevDoc.GetElement(materials(cnt)), Material)).Name
                        Catch ex As Exception
                            matStr = matStr & "|" & "Unknown"
                        End Try
                    Next
                Else
                    matStr = "N/A"
                End If

                Dim StartEnd As String = ""
                ' As in the first beam loop, a beam without a curve location is dropped from
                ' Structural Beams 2.
                locationCurve = TryCast(thisBeam.Location, Autodesk.Revit.DB.LocationCurve)
                Dim curve As Curve = locationCurve.Curve
                startPt = curve.GetEndPoint(0)
                endPt = curve.GetEndPoint(1)

                StartEnd = startPt.X & "," & startPt.Y & "," & startPt.Z & "," &
                    endPt.X & "," & endPt.Y & "," & endPt.Z
                If StartEnd.Length < 1 Then
                    StartEnd = "Not Found"
                End If

                rowCount = rowCount + 1

                ExtractToSheet(wb, "Structural Beams 2", rowCount, 0, id)
                ExtractToSheet(wb, "Structural Beams 2", rowCount, 1, name)
                ExtractToSheet(wb, "Structural Beams 2", rowCount, 2, BaseLevel)
                ExtractToSheet(wb, "Structural Beams 2", rowCount, 3, startOffset)
                ExtractToSheet(wb, "Structural Beams 2", rowCount, 4, endOffset)
                ExtractToSheet(wb, "Structural Beams 2", rowCount, 5, topElev)
                ExtractToSheet(wb, "Structural Beams 2", rowCount, 6, botElev)
                ExtractToSheet(wb, "Structural Beams 2", rowCount, 7, rotation)
                ExtractToSheet(wb, "Structural Beams 2", rowCount, 8, length)
                ExtractToSheet(wb, "Structural Beams 2", rowCount, 9, volume)
                ' The material and six-number start-end string sit in columns 10 and 11 here as
                ' well, matching the beam comparison's reads.
                ExtractToSheet(wb, "Structural Beams 2", rowCount, 10, matStr)
                ExtractToSheet(wb, "Structural Beams 2", rowCount, 11, StartEnd)
                Me.Text = "Extracting Beams - " & rowCount

                If Not Licensing.ActiveLic Then
                    If rowCount = 20 Then
                        Exit For
                    End If
                End If

            Catch ex As Exception

            End Try

        Next

        rowCount = 0
        If Not visitedAColumns2 Then
            CreateNewSheet(wb, "Arch Columns 2")
            visitedAColumns2 = True
        End If


        For Each curEle As Element In acolumns

            Dim thisColumn As Autodesk.Revit.DB.FamilyInstance = TryCast(curEle, Autodesk.Revit.DB.FamilyInstance)

            Try
                Dim id As String = curEle.Id.IntegerValue.ToString
                Dim name As String = thisColumn.Name
                Dim matStr As String = ""
                Dim level As String = "None"
                Dim baseOffset As String
                Dim topLevel As String
                Dim topOffset As String
                Dim volume As String
                Dim param As Autodesk.Revit.DB.Parameter

                Dim edgeLen As String = ""

                Try
                    Dim Lvl As Level = TryCast(prevDoc.GetElement(thisColumn.LevelId), Level)
                    level = Lvl.Name
                Catch ex As Exception
                    Try
                        param = curEle.LookupParameter("Base Level")
                        level = param.AsValueString

                    Catch exx As Exception

                    End Try

                End Try

                ' A Nothing display value also equals "" here and becomes "None".
                If level = "" Then
                    level = "None"
                End If

                param = curEle.LookupParameter("Base Offset")
                baseOffset = param.AsValueString

                param = curEle.LookupParameter("Top Level")
                topLevel = param.AsValueString

                param = curEle.LookupParameter("Top Offset")
                topOffset = param.AsValueString

                location = thisColumn.Location
                locationPoint = location

                param = curEle.LookupParameter("Volume")
                volume = param.AsValueString

                If My.Settings.MaterialsCheck = True Then
                    Dim materials As ICollection(Of Autodesk.Revit.DB.ElementId)
                    materials = thisColumn.GetMaterialIds(False)
                    Dim materialCount As Integer = materials.Count
                    For cnt As Integer = 0 To materialCount - 1 Step 1
                        Try
                            matStr = matStr & "|" & (TryCast(prevDoc.GetElement(materials(cnt)), Material)).Name
                        Catch ex As Exception
                            matStr = matStr & "|" & "Unknown"
                        End Try
                    Next
                Else
                    matStr = "N/A"
                End If

                Dim geom As GeometryElement
                Dim options As Autodesk.Revit.DB.Options = New Autodesk.Revit.DB.Options()
                geom = thisColumn.get_Geometry(options)

                For Each obj As GeometryObject In geom

                    Dim solid As Autodesk.Revit.DB.Solid = TryCast(obj, Autodesk.Revit.DB.Solid)
                    If Nothing IsNot solid Then
                        For Each edge As Autodesk.Revit.DB.Edge In solid.Edges
                            edgeLen = edgeLen & edge.ApproximateLength & ","
                        Next
                    End If
                Next

                If edgeLen.Length < 2 Then
                    edgeLen = "Not Found"
                End If

                rowCount = rowCount + 1

                ' Same ten columns as Arch Columns 1; the comparison reads both sheets with
                ' identical indices.
                ExtractToSheet(wb, "Arch Columns 2", rowCount, 0, id)
                ExtractToSheet(wb, "Arch Columns 2", rowCount, 1, name)
                ExtractToSheet(wb, "Arch Columns 2", rowCount, 2, level)
                ExtractToSheet(wb, "Arch Columns 2", rowCount, 3, baseOffset)
                ExtractToSheet(wb, "Arch Columns 2", rowCount, 4, topLevel)
                ExtractToSheet(wb, "Arch Columns 2", rowCount, 5, topOffset)
                ExtractToSheet(wb, "Arch Columns 2", rowCount, 6, locationPoint.Point.X & "," & locationPoint.Point.Y & "," & locationPoint.Point.Z)
                ExtractToSheet(wb, "Arch Columns 2", rowCount, 7, volume)
                ExtractToSheet(wb, "Arch Columns 2", rowCount, 8, matStr)
                ExtractToSheet(wb, "Arch Columns 2", rowCount, 9, edgeLen)
                Me.Text = "Extracting Architectural Columns - " & rowCount

                If Not Licensing.ActiveLic Then
                    If rowCount = 20 Then
                        Exit For
                    End If
                End If

            Catch ex As Exception

            End Try

        Next

        ' This file name is the key for the by-name lookup just below.
        wb.SaveAs(Path.GetTempPath & "Comparison Model.xlsx", FileFormat.OpenXMLWorkbook)

        ' These lookups find the two workbooks by the file names given to SaveAs earlier. Renaming
        ' either temp file means changing the name here as well.
        currWB = Me.WorkbookView1.ActiveWorkbookSet.Workbooks("Current Model.xlsx")
        wb = Me.WorkbookView1.ActiveWorkbookSet.Workbooks("Comparison Model.xlsx")

        ' A fresh workbook for the result. It is saved to the temp folder while still empty; this
        ' method writes nothing further to that file.
        difWb = Me.WorkbookView1.ActiveWorkbookSet.Workbooks.Add
        difWb.SaveAs(Path.GetTempPath & "Difference Document.xlsx", FileFormat.OpenXMLWorkbook)

        ' Each Add is followed by renaming the last sheet. This relies on Add appending the new
        ' sheet at the end of the collection.
        difWb.Worksheets(difWb.Worksheets.Count - 1).Name = "Info"
        difWb.Worksheets.Add
        difWb.Worksheets(difWb.Worksheets.Count - 1).Name = "Walls"
        difWb.Worksheets.Add
        difWb.Worksheets(difWb.Worksheets.Count - 1).Name = "Floors"
        difWb.Worksheets.Add
        difWb.Worksheets(difWb.Worksheets.Count - 1).Name = "Structural Columns"
        difWb.Worksheets.Add
        difWb.Worksheets(difWb.Worksheets.Count - 1).Name = "Structural Beams"
        difWb.Worksheets.Add
        difWb.Worksheets(difWb.Worksheets.Count - 1).Name = "Arch Columns"

        ' diffRNG and the two data ranges are pointed at each category's sheets in turn below;
        ' here they start on the Info sheets.
        Dim diffRNG As SpreadsheetGear.IRange = difWb.Worksheets("Info").Cells
        Dim dataRNG1 As SpreadsheetGear.IRange = currWB.Worksheets("Info").Cells
        Dim dataRNG2 As SpreadsheetGear.IRange = wb.Worksheets("Info").Cells

        diffRNG(0, 0).Value = "Delta Tools Model Comparison"
        diffRNG(1, 0).Value = "Date:"
        ' Each Info sheet takes its own Date.Now, so this time marks the start of the comparison,
        ' after both extractions.
        diffRNG(1, 1).Value = Date.Now
        diffRNG(2, 0).Value = "Analysis by:"
        diffRNG(2, 1).Value = Rvtapp.Application.Username
        diffRNG(3, 0).Value = "Current Version:"
        diffRNG(4, 0).Value = f1
        diffRNG(5, 0).Value = "Previous Version:"
        diffRNG(6, 0).Value = f2
        ' AutoFit after the values are written, so column 0 fits the longest label or path and
        ' column 1 fits the date and user name.
        diffRNG(0, 0).EntireColumn.AutoFit()
        diffRNG(1, 1).EntireColumn.AutoFit()
        ' Gridlines and headings are hidden on the difference workbook's Info sheet only; the
        ' category sheets keep their gridlines.
        difWb.Worksheets("Info").WindowInfo.DisplayGridlines = False
        difWb.Worksheets("Info").WindowInfo.DisplayHeadings = False
        ' tp is applied in each column's own unit. That is millimetres for wall width, square feet
        ' for face area, feet for edge lengths and coordinates, and whatever unit the display
        ' strings carry for the rest. A tp of zero turns every snapped single value into NaN. NaN
        ' never equals NaN, so each such field is then reported as changed.
        Dim tp As Double = My.Settings.ToleranceCheck

        ' Each category repeats four steps: header the difference sheet, pair current rows with
        ' previous rows by id, write each current row as modified, unchanged or new, then append
        ' ids found only in the previous version as removed.
        diffRNG = difWb.Worksheets("Walls").Cells
        dataRNG1 = currWB.Worksheets("Walls 1").Cells
        dataRNG2 = wb.Worksheets("Walls 2").Cells
        ' With only the header row on a sheet, RowCount is 1, so the loops over that sheet do not
        ' run at all.
        Dim UsedRng1 As SpreadsheetGear.IRange = currWB.Worksheets("Walls 1").UsedRange
        Dim UsedRng2 As SpreadsheetGear.IRange = wb.Worksheets("Walls 2").UsedRange

        diffRNG(0, 0).Value = "ID:"
        diffRNG(0, 1).Value = "Tracked Changes:"
        diffRNG(0, 0).EntireRow.Font.Bold = True
        diffRNG(0, 0).EntireRow.Font.Size = 12

        diffRNG(0, 2).EntireColumn.AutoFit()
        diffRNG(0, 3).EntireColumn.AutoFit()
        diffRNG(0, 4).EntireColumn.AutoFit()
        diffRNG(0, 5).EntireColumn.AutoFit()
        diffRNG(0, 6).EntireColumn.AutoFit()
        diffRNG(0, 7).EntireColumn.AutoFit()

        diffRNG(0, 0).EntireRow.Font.Bold = True
        diffRNG(0, 0).EntireRow.Font.Size = 12
        ' diffCount is the next free row in the difference sheet, since row 0 holds the headers
        ' written above.
        Dim diffCount As Integer = 1
        ' Row index in the current-version sheet; it also labels the entry in failedRowList when a
        ' row fails.
        Dim currVersionCount As Integer
        ' Set by the reverse pass when a previous-version id is found among the current ids.
        Dim wasPresent As Boolean
        Dim newVersionChanges As List(Of String)
        ' Set when an id match is found. Together with newVersionChanges.Count it picks one of the
        ' three outcomes for the row.
        Dim elementPresent As Boolean = False

        ' f1V and f2V hold the ids under comparison; the reverse pass reuses them with the scan
        ' order swapped.
        Dim f1V As String
        Dim f2V As String
        ' Reused for each numeric field in turn. Every comparison assigns both before testing, so
        ' no value carries over from one field to the next.
        Dim double1 As Double
        Dim double2 As Double
        Dim f1VStr() As String
        Dim f2VStr() As String
        ' Rebuilt by appending, which is why both are set back to "" before each edge-string
        ' comparison.
        Dim f1VF As String = ""
        Dim f2VF As String = ""
        ' Collects one entry per current-version row whose comparison threw, across all five
        ' categories; they are listed on the Info sheet at the end.
        Dim failedRowList As New List(Of String)
        ' If the current sheet has no data rows, the forward loop never updates rowCount, so the
        ' removed pass still starts at row 1.
        rowCount = 1

        ' Row 0 holds each sheet's header, so UsedRange starts at row 0, data starts at row 1, and
        ' RowCount - 1 is the index of the last data row.
        For currVersionCount = 1 To (UsedRng1.RowCount - 1) Step 1
            Try
                ' A fresh list per element, so changes found for one row never appear on the next.
                newVersionChanges = New List(Of String)
                elementPresent = False
                ' An empty ID cell has a Value of Nothing, and ToString then throws. The row is
                ' logged and skipped.
                f1V = dataRNG1(currVersionCount, 0).Value.ToString
                ' If the previous sheet has no data rows, no match is ever found and every current
                ' element is reported as new.
                For cnt = 1 To (UsedRng2.RowCount - 1) Step 1

                    ' Inside the current row's Try: an empty id cell in sheet 2 throws here and
                    ' the current row is logged as failed, even though the empty cell belongs to
                    ' the other version.
                    f2V = dataRNG2(cnt, 0).Value.ToString

                    ' A Select Case with a single Case is a plain string equality test on the
                    ' element IDs. Elements are paired only by ID. The first matching row in the
                    ' previous version is used and Exit For ends the scan, so a repeated ID
                    ' further down sheet 2 is never compared. Every current row scans all previous
                    ' rows, so the work grows with the product of the two row counts.
                    Select Case f1V
                        Case f2V

                            elementPresent = True

                            ' Name, bottom level and top level are the stored display text,
                            ' compared as whole strings with no tolerance.
                            If dataRNG1(currVersionCount, 1).Value.ToString <> dataRNG2(cnt, 1).Value.ToString Then newVersionChanges.Add("Name")
                            If dataRNG1(currVersionCount, 2).Value.ToString <> dataRNG2(cnt, 2).Value.ToString Then newVersionChanges.Add("Bot Level")
                            If dataRNG1(currVersionCount, 3).Value.ToString <> dataRNG2(cnt, 3).Value.ToString Then newVersionChanges.Add("Top Level")

                            ' The cell text is converted to Double under the current culture. A
                            ' cell that does not read as a number throws. The whole row is then
                            ' left out of the difference sheet and logged in failedRowList
                            ' instead.
                            double1 = dataRNG1(currVersionCount, 4).Value.ToString
                            double2 = dataRNG2(cnt, 4).Value.ToString
                            ' Values are snapped to the nearest multiple of tp, and the snapped
                            ' values are compared. This is bucketing, not a distance test. With tp
                            ' = 0.5, 3.2 and 3.3 become 3.0 and 3.5 and are reported as changed,
                            ' while 3.3 and 3.7 both become 3.5 and are not. Math.Round sends
                            ' halves to the even neighbour, so 3.25 / 0.5 = 6.5 snaps to 6 and
                            ' gives 3.0.
                            double1 = Math.Round(double1 / tp) * tp
                            double2 = Math.Round(double2 / tp) * tp
                            If double1 <> double2 Then newVersionChanges.Add("Height")

                            ' Width is stored in millimetres, so tp is in millimetres here. With
                            ' tp = 1, 152.4 and 152.6 become 152 and 153 and count as a change,
                            ' while 152.4 and 152.45 both become 152 and do not.
                            double2 = dataRNG2(cnt, 5).Value.ToString
                            double1 = dataRNG1(currVersionCount, 5).Value.ToString
                            double1 = Math.Round(double1 / tp) * tp
                            double2 = Math.Round(double2 / tp) * tp
                            If double1 <> double2 Then newVersionChanges.Add("Width")

                            ' When the setting is off, both material columns hold "N/A", so there
                            ' is nothing to compare.
                            If My.Settings.MaterialsCheck = True Then
                                Try
                                    If dataRNG1(currVersionCount, 6).Value.ToString <> dataRNG2(cnt, 6).Value.ToString Then newVersionChanges.Add("Material")
                                Catch ex As Exception

                                End Try
                            End If

                            ' The stored Boolean text is compared directly, so only a change of
                            ' structural usage class shows up here.
                            If dataRNG1(currVersionCount, 7).Value.ToString <> dataRNG2(cnt, 7).Value.ToString Then newVersionChanges.Add("Is Structural")

                            ' Face area is in square feet, so the same tp acts on a different unit
                            ' here. With tp = 1, 10.4 and 10.6 become 10 and 11 and are reported.
                            double2 = dataRNG2(cnt, 8).Value.ToString
                            double1 = dataRNG1(currVersionCount, 8).Value.ToString
                            double1 = Math.Round(double1 / tp) * tp
                            double2 = Math.Round(double2 / tp) * tp
                            If double1 <> double2 Then newVersionChanges.Add("Face Area")

                            ' Orientation is compared as exact text, without the tolerance.
                            If dataRNG1(currVersionCount, 9).Value.ToString <> dataRNG2(cnt, 9).Value.ToString Then newVersionChanges.Add("Location")

                            ' Edge lengths are compared one by one after each is snapped to tp.
                            ' The stored string ends with a comma, so Split yields a trailing
                            ' empty entry, which becomes 0. With tp = 0.5, "1.2,4.6," becomes
                            ' "1,4.5,0,". Order matters: the same lengths listed in another order
                            ' count as a change. "Not Found" counts as a single 0.
                            f1VStr = dataRNG1(currVersionCount, 11).Value.ToString.Split(",")
                            f2VStr = dataRNG2(cnt, 11).Value.ToString.Split(",")

                            f1VF = ""
                            f2VF = ""

                            For Each s In f1VStr
                                If (s.Length = 0) Or (s = "Not Found") Then
                                    s = "0"
                                End If
                                ' s is a string, so s / tp converts it to Double under the current
                                ' culture. An entry that does not read as a number throws and
                                ' sends the whole row to failedRowList.
                                double1 = Math.Round(s / tp) * tp
                                ' CStr formats the snapped value, and the two built strings are
                                ' compared as text. Both the number of edges and each snapped
                                ' length must agree: three edges against four always count as a
                                ' change.
                                f1VF = f1VF & CStr(double1) & ","
                            Next

                            For Each s In f2VStr
                                If (s.Length = 0) Or (s = "Not Found") Then
                                    s = "0"
                                End If
                                double2 = Math.Round(s / tp) * tp
                                f2VF = f2VF & CStr(double2) & ","
                            Next

                            If f1VF <> f2VF Then newVersionChanges.Add("Extended Geometry")

                            Exit For

                    End Select

                Next

                ' Each current element gets one of three outcomes: a gold "Mod" row, a plain "No
                ' Change" row, or a green "New Element" row when its ID is absent from the
                ' previous version. Button1, Button2 and Button3 match these exact texts, so any
                ' change to them must be made there too.
                If elementPresent Then
                    If newVersionChanges.Count > 0 Then
                        diffRNG(diffCount, 0).Value = f1V
                        Dim st As String = "  Mod: "
                        For Each s In newVersionChanges
                            st = st & ", " & s
                        Next
                        ' With changes Name and Width, st is "  Mod: , Name, Width" and the cell
                        ' receives "Mod: , Name, Width". Button3 counts any text other than the
                        ' three fixed outcome strings as a modification.
                        diffRNG(diffCount, 1).Value = st.Substring(2)
                        diffRNG(diffCount, 0).EntireRow.Font.Color = System.Drawing.Color.Gold
                        diffCount = diffCount + 1
                    Else
                        ' Unchanged elements keep the default font colour; only new, modified and
                        ' removed rows are coloured.
                        diffRNG(diffCount, 0).Value = f1V
                        diffRNG(diffCount, 1).Value = "No Change"
                        diffCount = diffCount + 1
                    End If
                Else
                    diffRNG(diffCount, 0).Value = f1V
                    diffRNG(diffCount, 1).Value = "New Element, not present in older version"
                    diffRNG(diffCount, 0).EntireRow.Font.Color = System.Drawing.Color.Green
                    diffCount = diffCount + 1
                End If

                ' rowCount follows diffCount so that the removed-element pass below appends after
                ' the last row written here.
                rowCount = diffCount
                ' Shows the next free difference row, so the number runs one ahead of the rows
                ' written.
                Me.Text = "Comparing Walls - " & diffCount

            Catch ex As Exception
                ' The category, row index and exception text go into failedRowList. The
                ' element gets no row in the difference sheet but is listed on the Info sheet.
                failedRowList.Add("Walls Line " & currVersionCount & " - " & ex.ToString)

            End Try
        Next

        ' This is the reverse pass: an ID present only in the previous version is reported in red
        ' as removed. "This version" in the text means the current model, f1.
        For currLoop = 1 To (UsedRng2.RowCount - 1) Step 1
            wasPresent = False
            ' This pass is not inside a per-row Try. An empty id cell in either sheet throws out
            ' of the whole run, where the outer Catch closes the models and rethrows.
            f2V = dataRNG2(currLoop, 0).Value.ToString
            For cnt = 1 To (UsedRng1.RowCount - 1) Step 1
                f1V = dataRNG1(cnt, 0).Value.ToString
                ' The same exact string test as the Select Case in the forward pass, so both
                ' passes agree on which ids match.
                If f2V = f1V Then
                    wasPresent = True
                    Exit For
                End If
            Next

            If Not wasPresent Then
                ' rowCount starts where the forward pass stopped. With five current rows written
                ' to rows 1 to 5, rowCount is 6 and the first removed id goes to row 6.
                diffRNG(rowCount, 0).Value = f2V
                diffRNG(rowCount, 1).Value = "Removed Element, not present in this version"
                diffRNG(rowCount, 0).EntireRow.Font.Color = System.Drawing.Color.Red
                rowCount = rowCount + 1
            End If

        Next


        ' Fitted after all rows are written, so the columns fit the longest id and the longest
        ' change list.
        diffRNG(0, 0).EntireColumn.AutoFit()
        diffRNG(0, 1).EntireColumn.AutoFit()

        ' Reassigning the ranges points the same comparison at the next category. rowCount and
        ' diffCount are reset below so the new sheet also starts at row 1.
        diffRNG = difWb.Worksheets("Floors").Cells
        dataRNG1 = currWB.Worksheets("Floors 1").Cells
        dataRNG2 = wb.Worksheets("Floors 2").Cells
        UsedRng1 = currWB.Worksheets("Floors 1").UsedRange
        UsedRng2 = wb.Worksheets("Floors 2").UsedRange

        diffRNG(0, 0).Value = "ID:"
        diffRNG(0, 1).Value = "Tracked Changes:"
        diffRNG(0, 0).EntireRow.Font.Bold = True
        diffRNG(0, 0).EntireRow.Font.Size = 12

        diffRNG(0, 2).EntireColumn.AutoFit()
        diffRNG(0, 3).EntireColumn.AutoFit()
        diffRNG(0, 4).EntireColumn.AutoFit()
        diffRNG(0, 5).EntireColumn.AutoFit()
        diffRNG(0, 6).EntireColumn.AutoFit()
        diffRNG(0, 7).EntireColumn.AutoFit()

        rowCount = 1
        diffCount = 1

        ' For floors, level offset, thickness and total face area use tp. Name, level, top and
        ' bottom elevation and volume are compared as exact display text.
        For currVersionCount = 1 To (UsedRng1.RowCount - 1) Step 1

            Try
                newVersionChanges = New List(Of String)
                elementPresent = False

                f1V = dataRNG1(currVersionCount, 0).Value.ToString

                For cnt = 1 To (UsedRng2.RowCount - 1) Step 1

                    f2V = dataRNG2(cnt, 0).Value.ToString

                    Select Case f1V
                        Case f2V

                            elementPresent = True

                            If dataRNG1(currVersionCount, 1).Value.ToString <> dataRNG2(cnt, 1).Value.ToString Then newVersionChanges.Add("Name")
                            If dataRNG1(currVersionCount, 2).Value.ToString <> dataRNG2(cnt, 2).Value.ToString Then newVersionChanges.Add("Level")

                            ' Level offset is read as a number and snapped to tp; a cell that does
                            ' not convert throws and the floor goes to failedRowList.
                            double1 = dataRNG1(currVersionCount, 3).Value.ToString
                            double2 = dataRNG2(cnt, 3).Value.ToString
                            double1 = Math.Round(double1 / tp) * tp
                            double2 = Math.Round(double2 / tp) * tp
                            If double1 <> double2 Then newVersionChanges.Add("Level Offset")

                            If dataRNG1(currVersionCount, 4).Value.ToString <> dataRNG2(cnt, 4).Value.ToString Then newVersionChanges.Add("Level at Top")
                            If dataRNG1(currVersionCount, 5).Value.ToString <> dataRNG2(cnt, 5).Value.ToString Then newVersionChanges.Add("Level at Bottom")

                            If dataRNG1(currVersionCount, 6).Value.ToString <> dataRNG2(cnt, 6).Value.ToString Then newVersionChanges.Add("Volume")

                            double1 = dataRNG1(currVersionCount, 7).Value.ToString
                            double2 = dataRNG2(cnt, 7).Value.ToString
                            double1 = Math.Round(double1 / tp) * tp
                            double2 = Math.Round(double2 / tp) * tp
                            If double1 <> double2 Then newVersionChanges.Add("Thickness")

                            If My.Settings.MaterialsCheck = True Then
                                Try
                                    If dataRNG1(currVersionCount, 8).Value.ToString <> dataRNG2(cnt, 8).Value.ToString Then newVersionChanges.Add("Material")
                                Catch ex As Exception

                                End Try
                            End If

                            ' Floors hold face area in column 9 and edges in column 10, one place
                            ' apart from walls. These indices must follow the Floors layout in
                            ' CreateNewSheet.
                            double1 = dataRNG1(currVersionCount, 9).Value.ToString
                            double2 = dataRNG2(cnt, 9).Value.ToString
                            double1 = Math.Round(double1 / tp) * tp
                            double2 = Math.Round(double2 / tp) * tp
                            If double1 <> double2 Then newVersionChanges.Add("Total Face Area")

                            f1VStr = dataRNG1(currVersionCount, 10).Value.ToString.Split(",")
                            f2VStr = dataRNG2(cnt, 10).Value.ToString.Split(",")

                            f1VF = ""
                            f2VF = ""

                            For Each s In f1VStr
                                If (s.Length = 0) Or (s = "Not Found") Then
                                    s = "0"
                                End If
                                double1 = Math.Round(s / tp) * tp
                                f1VF = f1VF & CStr(double1) & ","
                            Next

                            For Each s In f2VStr
                                If (s.Length = 0) Or (s = "Not Found") Then
                                    s = "0"
                                End If
                                double2 = Math.Round(s / tp) * tp
                                f2VF = f2VF & CStr(double2) & ","
                            Next

                            If f1VF <> f2VF Then newVersionChanges.Add("Extended Geometry")

                            Exit For

                    End Select

                Next

                If elementPresent Then
                    If newVersionChanges.Count > 0 Then
                        diffRNG(diffCount, 0).Value = f1V
                        Dim st As String = "  Mod: "
                        For Each s In newVersionChanges
                            st = st & ", " & s
                        Next
                        diffRNG(diffCount, 1).Value = st.Substring(2)
                        diffRNG(diffCount, 0).EntireRow.Font.Color = System.Drawing.Color.Gold
                        diffCount = diffCount + 1
                    Else
                        diffRNG(diffCount, 0).Value = f1V
                        diffRNG(diffCount, 1).Value = "No Change"
                        diffCount = diffCount + 1
                    End If
                Else
                    diffRNG(diffCount, 0).Value = f1V
                    diffRNG(diffCount, 1).Value = "New Element, not present in older version"
                    diffRNG(diffCount, 0).EntireRow.Font.Color = System.Drawing.Color.Green
                    diffCount = diffCount + 1
                End If

                rowCount = diffCount
                Me.Text = "Comparing Floors - " & diffCount


            Catch ex As Exception
                failedRowList.Add("Floors Line " & currVersionCount & " - " & ex.ToString)


            End Try
        Next


        For currLoop = 1 To (UsedRng2.RowCount - 1) Step 1
            wasPresent = False
            f2V = dataRNG2(currLoop, 0).Value.ToString
            For cnt = 1 To (UsedRng1.RowCount - 1) Step 1
                f1V = dataRNG1(cnt, 0).Value.ToString
                If f2V = f1V Then
                    wasPresent = True
                    Exit For
                End If
            Next

            If Not wasPresent Then
                diffRNG(rowCount, 0).Value = f2V
                diffRNG(rowCount, 1).Value = "Removed Element, not present in this version"
                diffRNG(rowCount, 0).EntireRow.Font.Color = System.Drawing.Color.Red
                rowCount = rowCount + 1

            End If

        Next

        diffRNG(0, 0).EntireColumn.AutoFit()
        diffRNG(0, 1).EntireColumn.AutoFit()

        diffRNG = difWb.Worksheets("Structural Columns").Cells
        dataRNG1 = currWB.Worksheets("Structural Columns 1").Cells
        dataRNG2 = wb.Worksheets("Structural Columns 2").Cells
        UsedRng1 = currWB.Worksheets("Structural Columns 1").UsedRange
        UsedRng2 = wb.Worksheets("Structural Columns 2").UsedRange

        diffRNG(0, 0).Value = "ID:"
        diffRNG(0, 1).Value = "Tracked Changes:"
        diffRNG(0, 0).EntireRow.Font.Bold = True
        diffRNG(0, 0).EntireRow.Font.Size = 12

        diffRNG(0, 2).EntireColumn.AutoFit()
        diffRNG(0, 3).EntireColumn.AutoFit()
        diffRNG(0, 4).EntireColumn.AutoFit()
        diffRNG(0, 5).EntireColumn.AutoFit()
        diffRNG(0, 6).EntireColumn.AutoFit()
        diffRNG(0, 7).EntireColumn.AutoFit()

        rowCount = 1
        diffCount = 1

        ' For structural columns, base and top offsets use tp. Location and volume are compared as
        ' exact text, so any change in the raw coordinates counts.
        For currVersionCount = 1 To (UsedRng1.RowCount - 1) Step 1

            Try
                newVersionChanges = New List(Of String)
                elementPresent = False

                f1V = dataRNG1(currVersionCount, 0).Value.ToString

                For cnt = 1 To (UsedRng2.RowCount - 1) Step 1

                    f2V = dataRNG2(cnt, 0).Value.ToString

                    Select Case f1V
                        Case f2V

                            elementPresent = True

                            If dataRNG1(currVersionCount, 1).Value.ToString <> dataRNG2(cnt, 1).Value.ToString Then newVersionChanges.Add("Name")
                            If dataRNG1(currVersionCount, 2).Value.ToString <> dataRNG2(cnt, 2).Value.ToString Then newVersionChanges.Add("Base Level")

                            double1 = dataRNG1(currVersionCount, 3).Value.ToString
                            double2 = dataRNG2(cnt, 3).Value.ToString
                            double1 = Math.Round(double1 / tp) * tp
                            double2 = Math.Round(double2 / tp) * tp
                            ' Base offset is snapped to tp before the test, so offsets falling in
                            ' the same step of tp count as equal.
                            If double1 <> double2 Then newVersionChanges.Add("Base Offset")

                            If dataRNG1(currVersionCount, 4).Value.ToString <> dataRNG2(cnt, 4).Value.ToString Then newVersionChanges.Add("Top Level")

                            double1 = dataRNG1(currVersionCount, 5).Value.ToString
                            double2 = dataRNG2(cnt, 5).Value.ToString
                            double1 = Math.Round(double1 / tp) * tp
                            double2 = Math.Round(double2 / tp) * tp
                            If double1 <> double2 Then newVersionChanges.Add("Top Offset")

                            ' Location is raw coordinates in feet with no tolerance, so a shift of
                            ' 0.0001 ft changes the text and is reported.
                            If dataRNG1(currVersionCount, 6).Value.ToString <> dataRNG2(cnt, 6).Value.ToString Then newVersionChanges.Add("Location")

                            If dataRNG1(currVersionCount, 7).Value.ToString <> dataRNG2(cnt, 7).Value.ToString Then newVersionChanges.Add("Volume")

                            If My.Settings.MaterialsCheck = True Then
                                Try
                                    If dataRNG1(currVersionCount, 8).Value.ToString <> dataRNG2(cnt, 8).Value.ToString Then newVersionChanges.Add("Material")
                                Catch ex As Exception

                                End Try
                            End If

                            ' Columns keep edge lengths in column 9, since they have no face-area
                            ' column.
                            f1VStr = dataRNG1(currVersionCount, 9).Value.ToString.Split(",")
                            f2VStr = dataRNG2(cnt, 9).Value.ToString.Split(",")

                            f1VF = ""
                            f2VF = ""

                            For Each s In f1VStr
                                If (s.Length = 0) Or (s = "Not Found") Then
                                    s = "0"
                                End If
                                double1 = Math.Round(s / tp) * tp
                                f1VF = f1VF & CStr(double1) & ","
                            Next

                            For Each s In f2VStr
                                If (s.Length = 0) Or (s = "Not Found") Then
                                    s = "0"
                                End If
                                double2 = Math.Round(s / tp) * tp
                                f2VF = f2VF & CStr(double2) & ","
                            Next

                            If f1VF <> f2VF Then newVersionChanges.Add("Extended Geometry")

                            Exit For

                    End Select

                Next

                If elementPresent Then
                    If newVersionChanges.Count > 0 Then
                        diffRNG(diffCount, 0).Value = f1V
                        Dim st As String = "  Mod: "
                        For Each s In newVersionChanges
                            st = st & ", " & s
                        Next
                        diffRNG(diffCount, 1).Value = st.Substring(2)
                        diffRNG(diffCount, 0).EntireRow.Font.Color = System.Drawing.Color.Gold
                        diffCount = diffCount + 1
                    Else
                        diffRNG(diffCount, 0).Value = f1V
                        diffRNG(diffCount, 1).Value = "No Change"
                        diffCount = diffCount + 1
                    End If
                Else
                    diffRNG(diffCount, 0).Value = f1V
                    diffRNG(diffCount, 1).Value = "New Element, not present in older version"
                    diffRNG(diffCount, 0).EntireRow.Font.Color = System.Drawing.Color.Green
                    diffCount = diffCount + 1
                End If

                rowCount = diffCount
                Me.Text = "Comparing Columns - " & diffCount

            Catch ex As Exception
                ' Structural column rows are labelled "Columns Line"; architectural columns use
                ' "Architectural Columns Line".
                failedRowList.Add("Columns Line " & currVersionCount & " - " & ex.ToString)

            End Try
        Next

        For currLoop = 1 To (UsedRng2.RowCount - 1) Step 1
            wasPresent = False
            f2V = dataRNG2(currLoop, 0).Value.ToString
            For cnt = 1 To (UsedRng1.RowCount - 1) Step 1
                f1V = dataRNG1(cnt, 0).Value.ToString
                If f2V = f1V Then
                    wasPresent = True
                    Exit For
                End If
            Next

            If Not wasPresent Then
                diffRNG(rowCount, 0).Value = f2V
                diffRNG(rowCount, 1).Value = "Removed Element, not present in this version"
                diffRNG(rowCount, 0).EntireRow.Font.Color = System.Drawing.Color.Red
                rowCount = rowCount + 1
            End If

        Next


        diffRNG(0, 0).EntireColumn.AutoFit()
        diffRNG(0, 1).EntireColumn.AutoFit()

        diffRNG = difWb.Worksheets("Structural Beams").Cells
        dataRNG1 = currWB.Worksheets("Structural Beams 1").Cells
        dataRNG2 = wb.Worksheets("Structural Beams 2").Cells
        UsedRng1 = currWB.Worksheets("Structural Beams 1").UsedRange
        UsedRng2 = wb.Worksheets("Structural Beams 2").UsedRange

        diffRNG(0, 0).Value = "ID:"
        diffRNG(0, 1).Value = "Tracked Changes:"
        diffRNG(0, 0).EntireRow.Font.Bold = True
        diffRNG(0, 0).EntireRow.Font.Size = 12

        diffRNG(0, 2).EntireColumn.AutoFit()
        diffRNG(0, 3).EntireColumn.AutoFit()
        diffRNG(0, 4).EntireColumn.AutoFit()
        diffRNG(0, 5).EntireColumn.AutoFit()
        diffRNG(0, 6).EntireColumn.AutoFit()
        diffRNG(0, 7).EntireColumn.AutoFit()

        rowCount = 1
        diffCount = 1

        ' For beams, offsets, elevations and length use tp. Name, reference level, rotation and
        ' volume are compared as exact text.
        For currVersionCount = 1 To (UsedRng1.RowCount - 1) Step 1

            Try
                newVersionChanges = New List(Of String)
                elementPresent = False

                f1V = dataRNG1(currVersionCount, 0).Value.ToString

                For cnt = 1 To (UsedRng2.RowCount - 1) Step 1

                    f2V = dataRNG2(cnt, 0).Value.ToString

                    Select Case f1V
                        Case f2V

                            elementPresent = True

                            ' Unlike the other categories, each beam field has its own Try. A
                            ' field that fails to convert adds a "Problem: ..." entry, and the row
                            ' is still written as modified rather than dropped.
                            Try

                                ' Name and reference level are exact text; a failure reading
                                ' either adds its Problem entry and the comparison goes on to the
                                ' next field.
                                If dataRNG1(currVersionCount, 1).Value.ToString <> dataRNG2(cnt, 1).Value.ToString Then newVersionChanges.Add("Name")
                            Catch ex As Exception
                                newVersionChanges.Add("Problem: Name!")

                            End Try

                            Try
                                If dataRNG1(currVersionCount, 2).Value.ToString <> dataRNG2(cnt, 2).Value.ToString Then newVersionChanges.Add("Reference Level")
                            Catch ex As Exception
                                newVersionChanges.Add("Problem: Ref Level!")

                            End Try

                            Try
                                double1 = dataRNG1(currVersionCount, 3).Value.ToString
                                double2 = dataRNG2(cnt, 3).Value.ToString
                                double1 = Math.Round(double1 / tp) * tp
                                double2 = Math.Round(double2 / tp) * tp
                                ' Start and end offsets, both elevations and length are snapped to
                                ' tp, each in its own Try, so a bad cell in one never hides a
                                ' change in another.
                                If double1 <> double2 Then newVersionChanges.Add("Start Level Offset")
                            Catch ex As Exception
                                newVersionChanges.Add("Problem: Start Level Offset!")

                            End Try

                            Try
                                double1 = dataRNG1(currVersionCount, 4).Value.ToString
                                double2 = dataRNG2(cnt, 4).Value.ToString
                                double1 = Math.Round(double1 / tp) * tp
                                double2 = Math.Round(double2 / tp) * tp
                                If double1 <> double2 Then newVersionChanges.Add("End Level Offset")
                            Catch ex As Exception
                                newVersionChanges.Add("Problem: End Level Offset!")

                            End Try

                            Try
                                double1 = dataRNG1(currVersionCount, 5).Value.ToString
                                double2 = dataRNG2(cnt, 5).Value.ToString
                                double1 = Math.Round(double1 / tp) * tp
                                double2 = Math.Round(double2 / tp) * tp
                                If double1 <> double2 Then newVersionChanges.Add("Elevation at Top")
                            Catch ex As Exception
                                newVersionChanges.Add("Problem: Elevation at Top!")

                            End Try

                            Try
                                double1 = dataRNG1(currVersionCount, 6).Value.ToString
                                double2 = dataRNG2(cnt, 6).Value.ToString
                                double1 = Math.Round(double1 / tp) * tp
                                double2 = Math.Round(double2 / tp) * tp
                                If double1 <> double2 Then newVersionChanges.Add("Elevation at Bottom")
                            Catch ex As Exception
                                newVersionChanges.Add("Problem: Elevation at Bot!")

                            End Try

                            Try
                                If dataRNG1(currVersionCount, 7).Value.ToString <> dataRNG2(cnt, 7).Value.ToString Then newVersionChanges.Add("Rotation")
                            Catch ex As Exception
                                newVersionChanges.Add("Problem: Rotation!")

                            End Try

                            Try
                                double1 = dataRNG1(currVersionCount, 8).Value.ToString
                                double2 = dataRNG2(cnt, 8).Value.ToString
                                double1 = Math.Round(double1 / tp) * tp
                                double2 = Math.Round(double2 / tp) * tp
                                If double1 <> double2 Then newVersionChanges.Add("Length")
                            Catch ex As Exception
                                newVersionChanges.Add("Problem: Length!")

                            End Try

                            Try
                                If dataRNG1(currVersionCount, 9).Value.ToString <> dataRNG2(cnt, 9).Value.ToString Then newVersionChanges.Add("Volume")
                            Catch ex As Exception
                                newVersionChanges.Add("Problem: Volume!")

                            End Try

                            ' A failure while comparing beam materials is swallowed without a
                            ' Problem entry.
                            If My.Settings.MaterialsCheck = True Then
                                Try
                                    If dataRNG1(currVersionCount, 10).Value.ToString <> dataRNG2(cnt, 10).Value.ToString Then newVersionChanges.Add("Material")
                                Catch ex As Exception
                                End Try
                            End If
                            Try

                                ' Column 11 holds six coordinates with no trailing comma, so Split
                                ' yields exactly six entries. With tp = 0.5, "1,2,3,4,5,6" becomes
                                ' "1,2,3,4,5,6,", and a shift of an end point under a quarter of
                                ' tp usually snaps to the same value.
                                f1VStr = dataRNG1(currVersionCount, 11).Value.ToString.Split(",")
                                f2VStr = dataRNG2(cnt, 11).Value.ToString.Split(",")

                                f1VF = ""
                                f2VF = ""

                                For Each s In f1VStr
                                    If (s.Length = 0) Or (s = "Not Found") Then
                                        s = "0"
                                    End If
                                    double1 = Math.Round(s / tp) * tp
                                    f1VF = f1VF & CStr(double1) & ","
                                Next

                                For Each s In f2VStr
                                    If (s.Length = 0) Or (s = "Not Found") Then
                                        s = "0"
                                    End If
                                    double2 = Math.Round(s / tp) * tp
                                    f2VF = f2VF & CStr(double2) & ","
                                Next
                                If f1VF <> f2VF Then newVersionChanges.Add("Extended Geometry")

                            Catch ex As Exception
                                newVersionChanges.Add("Problem: Extended Geom!")

                            End Try

                            Exit For

                    End Select

                Next

                If elementPresent Then
                    If newVersionChanges.Count > 0 Then
                        diffRNG(diffCount, 0).Value = f1V
                        Dim st As String = "  Mod: "
                        For Each s In newVersionChanges
                            st = st & ", " & s
                        Next
                        diffRNG(diffCount, 1).Value = st.Substring(2)
                        diffRNG(diffCount, 0).EntireRow.Font.Color = System.Drawing.Color.Gold
                        diffCount = diffCount + 1
                    Else
                        diffRNG(diffCount, 0).Value = f1V
                        diffRNG(diffCount, 1).Value = "No Change"
                        diffCount = diffCount + 1
                    End If
                Else
                    diffRNG(diffCount, 0).Value = f1V
                    diffRNG(diffCount, 1).Value = "New Element, not present in older version"
                    diffRNG(diffCount, 0).EntireRow.Font.Color = System.Drawing.Color.Green
                    diffCount = diffCount + 1
                End If

                rowCount = diffCount
                Me.Text = "Comparing Beams - " & diffCount

            Catch ex As Exception
                ' Rows land here only when something outside the per-field Trys fails, such as
                ' reading an id cell.
                failedRowList.Add("Beams Line " & currVersionCount & " - " & ex.ToString)

            End Try
        Next

        For currLoop = 1 To (UsedRng2.RowCount - 1) Step 1
            wasPresent = False
            f2V = dataRNG2(currLoop, 0).Value.ToString
            For cnt = 1 To (UsedRng1.RowCount - 1) Step 1
                f1V = dataRNG1(cnt, 0).Value.ToString
                If f2V = f1V Then
                    wasPresent = True
                    Exit For
                End If
            Next

            If Not wasPresent Then
                diffRNG(rowCount, 0).Value = f2V
                diffRNG(rowCount, 1).Value = "Removed Element, not present in this version"
                diffRNG(rowCount, 0).EntireRow.Font.Color = System.Drawing.Color.Red
                rowCount = rowCount + 1

            End If

        Next


        diffRNG(0, 0).EntireColumn.AutoFit()
        diffRNG(0, 1).EntireColumn.AutoFit()

        diffRNG = difWb.Worksheets("Arch Columns").Cells
        dataRNG1 = currWB.Worksheets("Arch Columns 1").Cells
        dataRNG2 = wb.Worksheets("Arch Columns 2").Cells
        UsedRng1 = currWB.Worksheets("Arch Columns 1").UsedRange
        UsedRng2 = wb.Worksheets("Arch Columns 2").UsedRange

        diffRNG(0, 0).Value = "ID:"
        diffRNG(0, 1).Value = "Tracked Changes:"
        diffRNG(0, 0).EntireRow.Font.Bold = True
        diffRNG(0, 0).EntireRow.Font.Size = 12

        diffRNG(0, 2).EntireColumn.AutoFit()
        diffRNG(0, 3).EntireColumn.AutoFit()
        diffRNG(0, 4).EntireColumn.AutoFit()
        diffRNG(0, 5).EntireColumn.AutoFit()
        diffRNG(0, 6).EntireColumn.AutoFit()
        diffRNG(0, 7).EntireColumn.AutoFit()

        rowCount = 1
        diffCount = 1

        ' Architectural columns use the same columns and rules as structural columns.
        For currVersionCount = 1 To (UsedRng1.RowCount - 1) Step 1

            Try
                newVersionChanges = New List(Of String)
                elementPresent = False

                f1V = dataRNG1(currVersionCount, 0).Value.ToString

                For cnt = 1 To (UsedRng2.RowCount - 1) Step 1

                    f2V = dataRNG2(cnt, 0).Value.ToString

                    Select Case f1V
                        Case f2V

                            elementPresent = True

                            If dataRNG1(currVersionCount, 1).Value.ToString <> dataRNG2(cnt, 1).Value.ToString Then newVersionChanges.Add("Name")
                            If dataRNG1(currVersionCount, 2).Value.ToString <> dataRNG2(cnt, 2).Value.ToString Then newVersionChanges.Add("Base Level")

                            double1 = dataRNG1(currVersionCount, 3).Value.ToString
                            double2 = dataRNG2(cnt, 3).Value.ToString
                            double1 = Math.Round(double1 / tp) * tp
                            double2 = Math.Round(double2 / tp) * tp
                            ' As for structural columns, offsets are snapped and the level names
                            ' are exact text.
                            If double1 <> double2 Then newVersionChanges.Add("Base Offset")

                            If dataRNG1(currVersionCount, 4).Value.ToString <> dataRNG2(cnt, 4).Value.ToString Then newVersionChanges.Add("Top Level")

                            double1 = dataRNG1(currVersionCount, 5).Value.ToString
                            double2 = dataRNG2(cnt, 5).Value.ToString
                            double1 = Math.Round(double1 / tp) * tp
                            double2 = Math.Round(double2 / tp) * tp
                            If double1 <> double2 Then newVersionChanges.Add("Top Offset")

                            If dataRNG1(currVersionCount, 6).Value.ToString <> dataRNG2(cnt, 6).Value.ToString Then newVersionChanges.Add("Location")

                            If dataRNG1(currVersionCount, 7).Value.ToString <> dataRNG2(cnt, 7).Value.ToString Then newVersionChanges.Add("Volume")

                            If My.Settings.MaterialsCheck = True Then
                                Try
                                    If dataRNG1(currVersionCount, 8).Value.ToString <> dataRNG2(cnt, 8).Value.ToString Then newVersionChanges.Add("Material")
                                Catch ex As Exception

                                End Try
                            End If

                            ' Architectural columns also store edge lengths in column 9, matching
                            ' their CreateNewSheet layout.
                            f1VStr = dataRNG1(currVersionCount, 9).Value.ToString.Split(",")
                            f2VStr = dataRNG2(cnt, 9).Value.ToString.Split(",")

                            f1VF = ""
                            f2VF = ""

                            For Each s In f1VStr
                                If (s.Length = 0) Or (s = "Not Found") Then
                                    s = "0"
                                End If
                                double1 = Math.Round(s / tp) * tp
                                f1VF = f1VF & CStr(double1) & ","
                            Next

                            For Each s In f2VStr
                                If (s.Length = 0) Or (s = "Not Found") Then
                                    s = "0"
                                End If
                                double2 = Math.Round(s / tp) * tp
                                f2VF = f2VF & CStr(double2) & ","
                            Next

                            If f1VF <> f2VF Then newVersionChanges.Add("Extended Geometry")

                            Exit For

                    End Select

                Next

                If elementPresent Then
                    If newVersionChanges.Count > 0 Then
                        diffRNG(diffCount, 0).Value = f1V
                        Dim st As String = "  Mod: "
                        For Each s In newVersionChanges
                            st = st & ", " & s
                        Next
                        diffRNG(diffCount, 1).Value = st.Substring(2)
                        diffRNG(diffCount, 0).EntireRow.Font.Color = System.Drawing.Color.Gold
                        diffCount = diffCount + 1
                    Else
                        diffRNG(diffCount, 0).Value = f1V
                        diffRNG(diffCount, 1).Value = "No Change"
                        diffCount = diffCount + 1
                    End If
                Else
                    diffRNG(diffCount, 0).Value = f1V
                    diffRNG(diffCount, 1).Value = "New Element, not present in older version"
                    diffRNG(diffCount, 0).EntireRow.Font.Color = System.Drawing.Color.Green
                    diffCount = diffCount + 1
                End If

                rowCount = diffCount
                Me.Text = "Comparing Architectural Columns - " & diffCount

            Catch ex As Exception
                ' The label names the category, so entries from all five categories can share the
                ' one list on the Info sheet.
                failedRowList.Add("Architectural Columns Line " & currVersionCount & " - " & ex.ToString)

            End Try
        Next

        For currLoop = 1 To (UsedRng2.RowCount - 1) Step 1
            wasPresent = False
            f2V = dataRNG2(currLoop, 0).Value.ToString
            For cnt = 1 To (UsedRng1.RowCount - 1) Step 1
                f1V = dataRNG1(cnt, 0).Value.ToString
                If f2V = f1V Then
                    wasPresent = True
                    Exit For
                End If
            Next

            If Not wasPresent Then
                diffRNG(rowCount, 0).Value = f2V
                diffRNG(rowCount, 1).Value = "Removed Element, not present in this version"
                diffRNG(rowCount, 0).EntireRow.Font.Color = System.Drawing.Color.Red
                rowCount = rowCount + 1

            End If

        Next

        diffRNG(0, 0).EntireColumn.AutoFit()
        diffRNG(0, 1).EntireColumn.AutoFit()

        ' Rows whose comparison threw are listed on the Info sheet, below the model paths.
        For errRow = 0 To failedRowList.Count - 1
            ' Entries start at row 8, one below the previous-version path in row 6, leaving row 7
            ' empty. Each entry holds the full exception text.
            difWb.Worksheets("Info").Cells(8 + errRow, 0).Value = failedRowList(errRow)
        Next

        Catch
            ' currDoc and prevDoc start as Nothing, so only the models actually opened are closed,
            ' without saving.
            If currDoc IsNot Nothing Then currDoc.Close(False)
            If prevDoc IsNot Nothing Then prevDoc.Close(False)
            ' Releases the outer lock taken at the start of this method before rethrowing.
            Me.WorkbookView1.ReleaseLock()
            ' Throw with no argument rethrows the same exception and keeps its stack trace.
            Throw
        End Try

        ' The two extraction workbooks are closed, and both models are closed with Close(False),
        ' which discards any changes made to them.
        currWB.Close()
        wb.Close()
        currDoc.Close(False)
        prevDoc.Close(False)

        ' Restores the title after the progress texts used during extraction and comparison.
        Me.Text = "Delta Tools"

        ' Button1 to Button3 act on the active worksheet of WorkbookView1.ActiveWorkbook, so each
        ' category sheet is selected first. Each category gains " - Deleted", " - Added" and " -
        ' Modified" sheets. The difference workbook must be the active one by this point.
        difWb.Worksheets("Walls").Select()
        ' Each handler reads the active sheet's name when it starts, and all three end by
        ' selecting the category sheet again. The next click therefore still works on the same
        ' category; for Walls this adds "Walls - Deleted", "Walls - Added" and "Walls - Modified".
        Me.Button1.PerformClick()
        Me.Button2.PerformClick()
        Me.Button3.PerformClick()

        difWb.Worksheets("Floors").Select()
        Me.Button1.PerformClick()
        Me.Button2.PerformClick()
        Me.Button3.PerformClick()

        difWb.Worksheets("Structural Columns").Select()
        Me.Button1.PerformClick()
        Me.Button2.PerformClick()
        Me.Button3.PerformClick()

        difWb.Worksheets("Structural Beams").Select()
        Me.Button1.PerformClick()
        Me.Button2.PerformClick()
        Me.Button3.PerformClick()

        difWb.Worksheets("Arch Columns").Select()
        Me.Button1.PerformClick()
        Me.Button2.PerformClick()
        Me.Button3.PerformClick()

        ' Info is selected last, so the view handed to SharedParams.difView opens on the summary
        ' and its list of failed rows.
        difWb.Worksheets("Info").Select()

        ' This releases the lock taken at the start of RunComparison. SharedParams.difView receives
        ' the view after the release.
        Me.WorkbookView1.ReleaseLock()
        SharedParams.difView = Me.WorkbookView1
        ' On success the form closes itself at the end of its own Shown handler; FormClosing then
        ' stops Timer1.
        Me.Close()

        Return True

    End Function
    ''' <summary>
    ''' Writes one value as text into a single cell and autofits its column. Everything is stored as
    ''' a string, which is why the comparison reads cells back with ToString and converts them
    ''' itself.
    ''' </summary>
    Public Function ExtractToSheet(workbook As SpreadsheetGear.IWorkbook, Sheet As String, row As Integer, col As Integer, data As String) As Boolean

        Me.WorkbookView1.GetLock()

        ' A name with no matching sheet makes this line throw. Sheets are not created here, so
        ' CreateNewSheet must already have run for each sheet name used.
        Dim diffRNG As SpreadsheetGear.IRange = workbook.Worksheets(Sheet).Cells

        diffRNG(row, col).Value = data

        ' Autofitting on every write makes the cost grow with the number of cells written.
        diffRNG(row, col).EntireColumn.AutoFit()
        Me.WorkbookView1.ReleaseLock()

        ' Always returns True; problems surface only as exceptions.
        Return True

    End Function
    ''' <summary>
    ''' Appends a sheet and writes the header row for its category. Headers are chosen with
    ''' Contains, so "Walls 1" and "Walls 2" share the wall layout. The footing and foundation
    ''' layouts need the exact names.
    ''' </summary>
    Public Function CreateNewSheet(ByVal workbook As SpreadsheetGear.IWorkbook, ByVal SheetName As String) As Boolean


        Me.WorkbookView1.GetLock()

        Dim count As Integer = workbook.Worksheets.Count
        workbook.Worksheets.Add()
        ' count was taken before Add, so it is the index of the sheet just appended. A name
        ' already used in the workbook makes this assignment throw.
        workbook.Worksheets(count).Name = SheetName
        ' Hides the row and column headings on each extraction sheet; the header row written below
        ' labels the columns instead.
        workbook.Worksheets(count).WindowInfo.DisplayHeadings = False

        Dim diffRNG As SpreadsheetGear.IRange = workbook.Worksheets(SheetName).Cells

        ' Contains lets the " 1" and " 2" sheets share one layout. Each category's text appears in
        ' only one of the five category names used, so each sheet receives exactly one header set.
        If SheetName.Contains("Walls") Then
            diffRNG(0, 0).Value = "ID:"
            diffRNG(0, 1).Value = "Name:"
            diffRNG(0, 2).Value = "Bottom Level:"
            diffRNG(0, 3).Value = "Top Level:"
            diffRNG(0, 4).Value = "Height:"
            diffRNG(0, 5).Value = "Width:"
            diffRNG(0, 6).Value = "Material:"
            diffRNG(0, 7).Value = "Structural:"
            diffRNG(0, 8).Value = "Total Face Area:"
            diffRNG(0, 9).Value = "Location Orientation Coords:"
            diffRNG(0, 10).Value = "Extended Geometry (Location Point):"
            diffRNG(0, 11).Value = "Extended Geometry (Lengths):"

            diffRNG(0, 0).EntireRow.Font.Bold = True
            diffRNG(0, 0).EntireRow.Font.Size = 12

        End If

        If SheetName.Contains("Floors") Then
            diffRNG(0, 0).Value = "ID:"
            diffRNG(0, 1).Value = "Name:"
            diffRNG(0, 2).Value = "Level:"
            diffRNG(0, 3).Value = "Level Offset:"
            diffRNG(0, 4).Value = "Elevation at Top:"
            diffRNG(0, 5).Value = "Elevation at Bottom:"
            diffRNG(0, 6).Value = "Volume:"
            diffRNG(0, 7).Value = "Thickness:"
            diffRNG(0, 8).Value = "Material:"
            diffRNG(0, 9).Value = "Total Face Area:"
            diffRNG(0, 10).Value = "Extended Geometry (Lengths):"

            diffRNG(0, 0).EntireRow.Font.Bold = True
            diffRNG(0, 0).EntireRow.Font.Size = 12

        End If


        ' Contains("Structural Columns") does not match "Arch Columns 1", so the two column
        ' categories never overwrite each other's headers, even though their layouts match.
        If SheetName.Contains("Structural Columns") Then
            diffRNG(0, 0).Value = "ID:"
            diffRNG(0, 1).Value = "Name:"
            diffRNG(0, 2).Value = "Base Level:"
            diffRNG(0, 3).Value = "Base Offset:"
            diffRNG(0, 4).Value = "Top Level:"
            diffRNG(0, 5).Value = "Top Offset:"
            diffRNG(0, 6).Value = "Location:"
            diffRNG(0, 7).Value = "Volume:"
            diffRNG(0, 8).Value = "Material:"
            diffRNG(0, 9).Value = "Extended Geometry (Lengths):"

            diffRNG(0, 0).EntireRow.Font.Bold = True
            diffRNG(0, 0).EntireRow.Font.Size = 12

        End If

        If SheetName.Contains("Arch Columns") Then
            diffRNG(0, 0).Value = "ID:"
            diffRNG(0, 1).Value = "Name:"
            diffRNG(0, 2).Value = "Base Level:"
            diffRNG(0, 3).Value = "Base Offset:"
            diffRNG(0, 4).Value = "Top Level:"
            diffRNG(0, 5).Value = "Top Offset:"
            diffRNG(0, 6).Value = "Location:"
            diffRNG(0, 7).Value = "Volume:"
            diffRNG(0, 8).Value = "Material:"
            diffRNG(0, 9).Value = "Extended Geometry (Lengths):"

            diffRNG(0, 0).EntireRow.Font.Bold = True
            diffRNG(0, 0).EntireRow.Font.Size = 12

        End If

        If SheetName.Contains("Structural Beams") Then
            diffRNG(0, 0).Value = "ID:"
            diffRNG(0, 1).Value = "Name:"
            diffRNG(0, 2).Value = "Reference Level:"
            diffRNG(0, 3).Value = "Start Level Offset:"
            diffRNG(0, 4).Value = "End Level Offset:"
            diffRNG(0, 5).Value = "Elevation at Top:"
            diffRNG(0, 6).Value = "Elevation at Bottom:"
            diffRNG(0, 7).Value = "Rotation:"
            diffRNG(0, 8).Value = "Length:"
            diffRNG(0, 9).Value = "Volume:"
            diffRNG(0, 10).Value = "Material:"
            diffRNG(0, 11).Value = "Extended Geometry (Start - End):"

            diffRNG(0, 0).EntireRow.Font.Bold = True
            diffRNG(0, 0).EntireRow.Font.Size = 12

        End If
        ' Equality, not Contains, so a name such as "Structural Footings 1" would get no header
        ' row.
        If SheetName = "Structural Footings" Then
            diffRNG(0, 0).Value = "ID:"
            diffRNG(0, 1).Value = "Name:"
            diffRNG(0, 2).Value = "Level:"
            diffRNG(0, 3).Value = "Level Offset:"
            diffRNG(0, 4).Value = "Elevation at Bottom:"
            diffRNG(0, 5).Value = "Elevation at Top:"
            diffRNG(0, 6).Value = "Material:"
            diffRNG(0, 7).Value = "Extended Geometry (Center):"

            diffRNG(0, 0).EntireRow.Font.Bold = True
            diffRNG(0, 0).EntireRow.Font.Size = 12
        End If

        If SheetName = "Wall Foundations" Then
            diffRNG(0, 0).Value = "ID:"
            diffRNG(0, 1).Value = "Name:"
            diffRNG(0, 2).Value = "Elevation at Top:"
            diffRNG(0, 3).Value = "Elevation at Bottom:"
            diffRNG(0, 4).Value = "Width:"
            diffRNG(0, 5).Value = "Length:"
            diffRNG(0, 6).Value = "Material:"
            diffRNG(0, 7).Value = "Extended Geometry (Solids):"
            diffRNG(0, 8).Value = "Extended Geometry (Edges):"

            diffRNG(0, 0).EntireRow.Font.Bold = True
            diffRNG(0, 0).EntireRow.Font.Size = 12
        End If


        ' Balances the GetLock at the top; when called from RunComparison, the outer lock stays
        ' held.
        Me.WorkbookView1.ReleaseLock()
        ' Always returns True; failures surface only as exceptions.
        Return True

    End Function

    ''' <summary>
    ''' Copies element IDs from column 0 to the clipboard. A multi-row selection is joined with ";",
    ''' so rows holding 312 and 318 give "312;318". Otherwise only CurrRow is read.
    ''' </summary>
    Private Sub RibbonButton8_Click(sender As Object, e As EventArgs) Handles RibbonButton8.Click


        ' The IDs are read from whatever sheet of the active workbook is showing, which must hold
        ' element ids in column 0.
        Dim wb As SpreadsheetGear.IWorkbook = Me.WorkbookView1.ActiveWorkbook

        Me.WorkbookView1.GetLock()


        Dim myId As String
        ' currRange and CurrRow are shared fields and must already hold the current selection when
        ' the button is clicked.
        If frmChanges.currRange.RowCount > 1 Then
            ' Counts rows so the first ID is written without a leading separator; three rows give
            ' "312;318;320".
            Dim i = 0
            For Each rw As SpreadsheetGear.IRange In frmChanges.currRange.Rows

                If i = 0 Then
                    ' rw.Row is the absolute worksheet row, so it addresses the active sheet
                    ' directly, whatever the selection's position.
                    myId = wb.ActiveWorksheet.Cells(rw.Row, 0).Value.ToString
                Else
                    myId = myId & ";" & wb.ActiveWorksheet.Cells(rw.Row, 0).Value.ToString

                End If
                i = i + 1

            Next
        Else
            ' CurrRow is zero-based, so 0 would read the header and 1 reads the first ID.
            myId = wb.ActiveWorksheet.Cells(CurrRow, 0).Value.ToString
        End If
        ' The lock is released before the clipboard call so the view is not held while the
        ' clipboard is set.
        Me.WorkbookView1.ReleaseLock()
        My.Computer.Clipboard.SetText(myId)

    End Sub

    ''' <summary>
    ''' Setting SharedParametersFilename changes the shared parameter file for the whole Revit
    ''' session, not just for this call.
    ''' </summary>
    Private Function SetAndOpenExternalSharedParamFile(ByVal app As Autodesk.Revit.ApplicationServices.Application, ByVal sharedParameterFile As String) As Autodesk.Revit.DB.DefinitionFile
        ' The file name is assigned first so that OpenSharedParameterFile reads the new file.
        app.SharedParametersFilename = sharedParameterFile
        Return app.OpenSharedParameterFile

    End Function

    ''' <summary>
    ''' Binds an existing shared parameter, found by name in any group of the session's shared
    ''' parameter file, to the given categories of the active document.
    ''' </summary>
    Public Shared Sub RawCreateProjectParameterFromExistingSharedParameter(ByVal app As Autodesk.Revit.ApplicationServices.Application, ByVal name As String,
                                                    ByVal cats As Autodesk.Revit.DB.CategorySet, ByVal group As BuiltInParameterGroup, ByVal inst As Boolean)

        ' Opens whichever file the session currently has set, for example the one set by
        ' SetAndOpenExternalSharedParamFile.
        Dim defs As DefinitionFile = app.OpenSharedParameterFile
        If defs Is Nothing Then
            Throw New Exception("No SharedParameter File!")
        End If

        ' If several groups hold a definition with this name, the first one found is used.
        Dim foundDefs = From dg As DefinitionGroup In defs.Groups From d As Definition In dg.Definitions Where d.Name = name Select d

        ' foundDefs is a deferred LINQ query, so Count and First each run it again over every
        ' group of the file.
        If foundDefs Is Nothing OrElse foundDefs.Count < 1 Then
            Throw New Exception("Invalid Name Input!")
        End If

        ' Definitions read from a shared parameter file are ExternalDefinition objects; First
        ' returns the one from the earliest group that matches.
        Dim pdef As ExternalDefinition = foundDefs.First

        ' A type binding is the default. inst replaces it with an instance binding.
        Dim newBinding As Autodesk.Revit.DB.Binding = app.Create.NewTypeBinding(cats)

        If inst Then
            newBinding = app.Create.NewInstanceBinding(cats)
        End If

        ' The binding goes into the session's active document, not a document passed in. Insert
        ' changes that document, so the caller must have a transaction open.
        Dim bindMap As BindingMap = New Autodesk.Revit.UI.UIApplication(app).ActiveUIDocument.Document.ParameterBindings
        bindMap.Insert(pdef, newBinding, group)

    End Sub

    ''' <summary>
    ''' Builds a "&lt;sheet&gt; - Deleted" sheet listing the IDs marked as removed. If that sheet
    ''' already exists, the rename throws, the blank sheet just added is deleted, and the existing
    ''' one is selected.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' Acts on the active sheet of the view's active workbook; RunComparison selects each
        ' category sheet before clicking.
        Dim wb As SpreadsheetGear.IWorkbook = Me.WorkbookView1.ActiveWorkbook
        Me.WorkbookView1.GetLock()
        Dim tail As String = " - Deleted"
        Dim count As Integer = wb.Worksheets.Count
        ' The name is read before any sheet is added, so the new sheet is named after the
        ' category: "Walls" gives "Walls - Deleted".
        Dim curShName As String = wb.ActiveWorksheet.Name
        Try
            wb.Worksheets.Add()
            ' count, taken before Add, is the index of the appended sheet.
            wb.Worksheets(count).Name = curShName & tail
        Catch ex As Exception
            ' The last sheet is the one just added. The lock must still be released before
            ' returning.
            wb.Worksheets(wb.Worksheets.Count - 1).Delete()
            wb.Worksheets(curShName & tail).Select()
            Me.WorkbookView1.ReleaseLock()
            Return
        End Try
        ' Reselects the category sheet, so the next PerformClick in RunComparison reads the same
        ' sheet name.
        wb.Worksheets(curShName).Select()
        Dim origUsedRange As SpreadsheetGear.IRange = Me.WorkbookView1.ActiveWorkbook.Worksheets(curShName).UsedRange
        Dim origData As SpreadsheetGear.IRange = wb.Worksheets(curShName).Cells
        ' Starts below the "ID(s):" header written into row 0 of the new sheet.
        Dim rowCount As Integer = 1
        Dim tryRow As Integer
        Dim opData As SpreadsheetGear.IRange = wb.Worksheets(curShName & tail).Cells
        opData(0, 0).Value = "ID(s):"


        For cnt = 1 To (origUsedRange.RowCount - 1) Step 1

            ' TryParse skips the header row and any row whose ID is not an integer.
            If Integer.TryParse(origData(cnt, 0).Value.ToString, tryRow) Then

                ' This must match the text written by RunComparison exactly.
                If origData(cnt, 1).Value.ToString = "Removed Element, not present in this version" Then
                    ' The ID is copied as text, exactly as it appears on the category sheet.
                    opData(rowCount, 0).Value = origData(cnt, 0).Value.ToString
                    rowCount = rowCount + 1
                End If

            End If
        Next

        opData(0, 0).EntireColumn.AutoFit()


        Me.WorkbookView1.ReleaseLock()

    End Sub

    ''' <summary>
    ''' Builds a "&lt;sheet&gt; - Added" sheet the same way, from rows marked as new elements.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        ' Same steps as Button1, with the " - Added" suffix and the new-element text.
        Dim wb As SpreadsheetGear.IWorkbook = Me.WorkbookView1.ActiveWorkbook
        Me.WorkbookView1.GetLock()
        Dim tail As String = " - Added"
        Dim count As Integer = wb.Worksheets.Count
        Dim curShName As String = wb.ActiveWorksheet.Name
        Try
            wb.Worksheets.Add()
            wb.Worksheets(count).Name = curShName & tail
        Catch ex As Exception
            wb.Worksheets(wb.Worksheets.Count - 1).Delete()
            wb.Worksheets(curShName & tail).Select()
            Me.WorkbookView1.ReleaseLock()
            Return
        End Try
        ' Reselected so that Button3, clicked next, works on the same category sheet.
        wb.Worksheets(curShName).Select()
        Dim origUsedRange As SpreadsheetGear.IRange = Me.WorkbookView1.ActiveWorkbook.Worksheets(curShName).UsedRange
        Dim origData As SpreadsheetGear.IRange = wb.Worksheets(curShName).Cells
        Dim rowCount As Integer = 1
        Dim tryRow As Integer
        Dim opData As SpreadsheetGear.IRange = wb.Worksheets(curShName & tail).Cells
        opData(0, 0).Value = "ID(s):"


        For cnt = 1 To (origUsedRange.RowCount - 1) Step 1

            ' Integer.TryParse passes only rows whose column 0 holds an integer id.
            If Integer.TryParse(origData(cnt, 0).Value.ToString, tryRow) Then

                ' This must match the text written by RunComparison exactly.
                If origData(cnt, 1).Value.ToString = "New Element, not present in older version" Then
                    opData(rowCount, 0).Value = origData(cnt, 0).Value.ToString
                    rowCount = rowCount + 1
                End If

            End If
        Next

        opData(0, 0).EntireColumn.AutoFit()

        Me.WorkbookView1.ReleaseLock()

    End Sub

    ''' <summary>
    ''' Builds a "&lt;sheet&gt; - Modified" sheet with each ID and its change list. A row counts as
    ''' modified when its text is none of the three fixed outcome strings.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click

        ' Same steps as Button1 and Button2, but the new sheet carries the change list in a second
        ' column.
        Dim wb As SpreadsheetGear.IWorkbook = Me.WorkbookView1.ActiveWorkbook
        Me.WorkbookView1.GetLock()
        Dim tail As String = " - Modified"
        Dim count As Integer = wb.Worksheets.Count
        Dim curShName As String = wb.ActiveWorksheet.Name
        Try
            wb.Worksheets.Add()
            wb.Worksheets(count).Name = curShName & tail
        Catch ex As Exception
            wb.Worksheets(wb.Worksheets.Count - 1).Delete()
            wb.Worksheets(curShName & tail).Select()
            Me.WorkbookView1.ReleaseLock()
            Return
        End Try
        wb.Worksheets(curShName).Select()
        Dim origUsedRange As SpreadsheetGear.IRange = Me.WorkbookView1.ActiveWorkbook.Worksheets(curShName).UsedRange
        Dim origData As SpreadsheetGear.IRange = wb.Worksheets(curShName).Cells
        Dim rowCount As Integer = 1
        Dim tryRow As Integer
        Dim opData As SpreadsheetGear.IRange = wb.Worksheets(curShName & tail).Cells
        opData(0, 0).Value = "ID(s):"
        opData(0, 1).Value = "Detected Modification:"


        For cnt = 1 To (origUsedRange.RowCount - 1) Step 1
            If Integer.TryParse(origData(cnt, 0).Value.ToString, tryRow) Then

                ' All three texts must differ, so any other text counts as modified, including a
                ' beam row holding only Problem entries.
                If (origData(cnt, 1).Value.ToString <> "No Change") And
                        (origData(cnt, 1).Value.ToString <> "New Element, not present in older version") And
                        (origData(cnt, 1).Value.ToString <> "Removed Element, not present in this version") Then
                    opData(rowCount, 0).Value = origData(cnt, 0).Value.ToString
                    ' Copies the change list as written, starting with "Mod: ", next to its ID.
                    opData(rowCount, 1).Value = origData(cnt, 1).Value.ToString
                    rowCount = rowCount + 1

                End If
            End If
        Next
        opData(0, 0).EntireColumn.AutoFit()
        opData(0, 1).EntireColumn.AutoFit()

        Me.WorkbookView1.ReleaseLock()


    End Sub

    ''' <summary>
    ''' Repaints so the form and its image stay drawn during the run.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Refreshing the picture box as well keeps its image drawn while RunComparison holds the
        ' UI thread.
        Me.Refresh()
        Me.PictureBox1.Refresh()

    End Sub

    ''' <summary>
    ''' Stops the repaint timer so it does not tick on a closing form.
    ''' </summary>
    Private Sub frmChanges_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Timer1.Stop()

    End Sub
End Class
