Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports ClosedXML.Excel

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Plays the user: answers each form the add-in opens, in the order queued, from a WinForms timer
''' on the test's thread. A form is named by its type: frmOpenDocs, MessageBoxForm, DialogForm (a
''' file dialog). A message box or file dialog that no step answers is noted and closed.
''' </summary>
Friend Class User
    ''' <summary>
    ''' Each entry pairs a form's runtime type name with the action that answers it. Only the head
    ''' of the queue is ever matched, so answers are used strictly in the order they were queued. A
    ''' form of another type waits until its own step reaches the head.
    ''' </summary>
    Private ReadOnly steps As New Queue(Of KeyValuePair(Of String, Action(Of Form)))
    ''' <summary>
    ''' Holds the forms already answered or closed. A form can stay open for a later tick while its
    ''' action is still pending through BeginInvoke, and this set keeps it from being answered
    ''' twice.
    ''' </summary>
    Private ReadOnly seen As New HashSet(Of Form)
    ''' <summary>
    ''' A WinForms timer ticks on the thread that created it. It fires only while that thread pumps
    ''' messages, and it does pump while a modal form the add-in shows is open.
    ''' </summary>
    Private WithEvents Ticker As New System.Windows.Forms.Timer With {.Interval = 50}
    ''' <summary>
    ''' Set when the User is made and again at each answered step. An unanswered message box or file
    ''' dialog is closed only once 10 seconds have passed since then.
    ''' </summary>
    Private idleSince As DateTime = DateTime.Now
    ''' <summary>
    ''' Holds the text of each message box answered through Msg, and an "Unexpected: " entry for
    ''' each one closed unanswered, in the order they were met.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)

    Public Sub New()
        ' The timer starts here, so the User must be made on the thread that later shows the
        ' forms, before the command runs.
        Ticker.Start()
    End Sub

    ''' <summary>
    ''' Returns Me so that steps can be chained. The kind is compared with the form type's bare
    ''' name, with no namespace.
    ''' </summary>
    Public Function Answer(kind As String, act As Action(Of Form)) As User
        steps.Enqueue(New KeyValuePair(Of String, Action(Of Form))(kind, act))
        Return Me
    End Function

    ''' <summary>Notes a message box's text and clicks the button with that caption.</summary>
    Public Function Msg(button As String) As User
        ' The text is read before the click, because the click closes the box.
        Return Answer("MessageBoxForm", Sub(f)
                                             Messages.Add(MessageText(f))
                                             Click(f, button)
                                         End Sub)
    End Function

    ''' <summary>Types a path into a file dialog (Nothing keeps the one it offers) and confirms it.</summary>
    Public Function File(path As String) As User
        Return Answer("DialogForm", Sub(f)
                                         If path IsNot Nothing Then
                                             ' The editable combo box (DropDown style) takes the
                                             ' file name; the first one found in depth-first order
                                             ' is used.
                                             Controls(f).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                                         End If
                                         ' Matching either "Open" or "Save" lets one step answer
                                         ' both open and save dialogs.
                                         Controls(f).OfType(Of Button)().First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
                                     End Sub)
    End Function

    ''' <summary>
    ''' Counts the steps not yet used. Tests assert zero to prove that every queued form did appear.
    ''' </summary>
    Public ReadOnly Property Pending As Integer
        Get
            Return steps.Count
        End Get
    End Property

    ''' <summary>
    ''' Handles at most one form per tick, then returns. ToList copies OpenForms, because closing a
    ''' form changes that collection during the loop. Reverse looks at the most recently added forms
    ''' first, so a dialog is examined before the form that opened it.
    ''' </summary>
    Private Sub Ticker_Tick(sender As Object, e As EventArgs) Handles Ticker.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().Reverse().ToList()
            If Not f.Visible OrElse seen.Contains(f) Then Continue For
            ' Example: with steps [frmInfo, MessageBoxForm] queued, a message box that shows first
            ' is left alone until the frmInfo step has been used.
            If steps.Count > 0 AndAlso f.GetType().Name = steps.Peek().Key Then
                seen.Add(f)
                idleSince = DateTime.Now
                Dim act = steps.Dequeue().Value
                ' BeginInvoke posts the action, so this tick returns before the action runs. The
                ' action may itself open a modal form, and later ticks then answer that form while
                ' its modal loop pumps.
                f.BeginInvoke(Sub() act(f))
                Return
            End If
            ' This fallback covers only message boxes and file dialogs. Any other unmatched form,
            ' such as frmSelector, stays open.
            If (f.GetType().Name = "MessageBoxForm" OrElse f.GetType().Name = "DialogForm") AndAlso
                    DateTime.Now - idleSince > TimeSpan.FromSeconds(10) Then
                seen.Add(f)
                Messages.Add("Unexpected: " & MessageText(f))
                ' Closing the form ends the modal call that showed it, so the command can go on.
                f.Close()
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads the private msgbox_text field by reflection. When the form's type has no such field,
    ''' the window caption is returned instead.
    ''' </summary>
    Public Shared Function MessageText(f As Form) As String
        Dim field = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return If(field Is Nothing, f.Text, CStr(field.GetValue(f)))
    End Function

    Public Shared Sub Click(f As Control, caption As String)
        ' Enumerable.First throws InvalidOperationException when no button has exactly this
        ' caption.
        Controls(f).OfType(Of Button)().First(Function(b) b.Text = caption).PerformClick()
    End Sub

    Public Shared Function Controls(root As Control) As IEnumerable(Of Control)
        ' Flattens the tree depth-first: each control comes before its own descendants. This finds
        ' buttons nested inside panels.
        Return root.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Controls(c)))
    End Function
End Class

Friend Module Harness
    Public ReadOnly LicenceFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ZALMETIX")

    ''' <summary>
    ''' Runs a test's body on a thread of its own, as Revit's UI thread, with Revit's output captured;
    ''' closes what the body left open.
    ''' </summary>
    Public Sub OnUiThread(body As Action(Of StringWriter))
        ' The body's exception is captured so it can be rethrown on the calling thread with its
        ' original stack trace.
        Dim failure As ExceptionDispatchInfo = Nothing
        Dim output As New StringWriter()
        ' Console.Out is replaced for the body, so whatever the host writes (the "Revit: ..."
        ' lines) lands in the StringWriter that Lines searches.
        Dim console0 = Console.Out
        Dim t As New Thread(Sub()
                                Try
                                    Console.SetOut(output)
                                    body(output)
                                Catch ex As Exception
                                    failure = ExceptionDispatchInfo.Capture(ex)
                                Finally
                                    ' The console is restored first, then every form the body left
                                    ' open is closed. This runs whether or not the body failed, so
                                    ' forms do not carry over into the next test.
                                    Console.SetOut(console0)
                                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                        f.Close()
                                    Next
                                End Try
                            End Sub)
        ' WinForms dialogs need an STA thread, and the apartment state must be set before Start.
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        ' Join blocks until the body is done. Together with the disabled parallelisation, only one
        ' test at a time owns the console, the settings and the open forms.
        t.Join()
        If failure IsNot Nothing Then failure.Throw()
    End Sub

    ''' <summary>Joins a command to Revit as the host does: the model open and active, then Execute.</summary>
    Public Function Run(command As IExternalCommand, model As String) As Result
        ' Each run gets a fresh application, and the model is opened and activated before Execute.
        Dim uiapp As New UIApplication(New Autodesk.Revit.ApplicationServices.Application())
        uiapp.OpenAndActivateDocument(model)
        Return command.Execute(New ExternalCommandData(uiapp), "", New ElementSet())
    End Function

    ''' <summary>True when another thread can take the view's lock: nobody is left holding it.</summary>
    Public Function Unlocked(view As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        ' The lock is taken on another thread. If someone holds it, GetLock blocks and Wait
        ' returns False after 5 seconds, leaving that task blocked.
        Return Threading.Tasks.Task.Run(Sub()
                                            view.GetLock()
                                            view.ReleaseLock()
                                        End Sub).Wait(5000)
    End Function

    Public Function NewFolder() As String
        ' The GUID's "N" format gives a new folder under the temp path on every call, so the
        ' models of separate tests never collide.
        Dim folder = Path.Combine(Path.GetTempPath(), "DeltaToolsTests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>The settings of a machine where Delta Tools has run before.</summary>
    Public Sub Settle(Optional tolerance As Double = 10, Optional materials As Boolean = False)
        ' Deleting the licence folder drops any licence state. Reset then restores the defaults
        ' before the overrides are applied. The welcome test sets Ran back to False afterwards.
        If Directory.Exists(LicenceFolder) Then Directory.Delete(LicenceFolder, True)
        Global.DeltaTools.My.Settings.Reset()
        Global.DeltaTools.My.Settings.Ran = True
        Global.DeltaTools.My.Settings.ToleranceCheck = tolerance
        Global.DeltaTools.My.Settings.MaterialsCheck = materials
    End Sub

    Public Function Lines(output As StringWriter, start As String) As String()
        ' Empty lines are kept, and only lines beginning with the prefix are returned, in output
        ' order.
        Return output.ToString().Split({Environment.NewLine}, StringSplitOptions.None).Where(Function(l) l.StartsWith(start)).ToArray()
    End Function

    ' ---- Model files in the Revit stand-in's format ----

    Public Function Wall(id As Integer, Optional width As Double = 0.656, Optional height As Double = 10,
                         Optional materials As String = "20", Optional box As String = "20,0.656,10") As XElement
        ' The wall lies on a 20-foot curve along x. Its height is stored as the "Unconnected
        ' Height" Double parameter, and its top is constrained to level 11.
        Return Element(id, "Wall", "Walls", "Generic - 200mm", "curve", "0,0,0,20,0,0", box, materials,
                       P("Top Constraint", "ElementId", 11), P("Unconnected Height", "Double", height),
                       New XAttribute("width", width), New XAttribute("orientation", "0,1,0"))
    End Function

    Public Function Floor(id As Integer) As XElement
        ' Passing Nothing as the location kind leaves the floor with no location attribute.
        Return Element(id, "Floor", "Floors", "Generic 300mm", Nothing, Nothing, "20,10,1", "20",
                       P("Height Offset From Level", "Double", 0), P("Elevation at Top", "Double", 0),
                       P("Elevation at Bottom", "Double", -1), P("Volume", "Double", 200), P("Thickness", "Double", 1))
    End Function

    Public Function Column(id As Integer, Optional category As String = "Structural Columns", Optional box As String = "1,1,10") As XElement
        ' A point location is used, and the category can be overridden, so the same builder also
        ' makes plain Columns.
        Return Element(id, "FamilyInstance", category, "W10x49", "point", "0,0,0", box, "21",
                       P("Base Offset", "Double", 0), P("Top Level", "ElementId", 11), P("Top Offset", "Double", 0), P("Volume", "Double", 10))
    End Function

    Public Function Beam(id As Integer, Optional length As Double = 20) As XElement
        Return Element(id, "FamilyInstance", "Structural Framing", "W12x26", "curve", "0,0,10,20,0,10", "20,0.5,1", "21",
                       P("Reference Level", "ElementId", 11), P("Start Level Offset", "Double", 0), P("End Level Offset", "Double", 0),
                       P("Elevation at Top", "Double", 10), P("Elevation at Bottom", "Double", 9),
                       P("Cross-Section Rotation", "Double", 0), P("Length", "Double", length), P("Volume", "Double", 1))
    End Function

    Private Function P(name As String, storage As String, value As Object) As XElement
        ' XAttribute formats Double values in the invariant culture, so 3.3 / 304.8 is written
        ' with a dot.
        Return New XElement("Parameter", New XAttribute("name", name), New XAttribute("storage", storage), New XAttribute("value", value))
    End Function

    Private Function Element(id As Integer, cls As String, category As String, name As String, locationKind As String, location As String,
                             box As String, materials As String, ParamArray more As Object()) As XElement
        ' Every element sits on level 10. The extra attributes and Parameter elements in more are
        ' flattened in as content.
        Dim e As New XElement("Element", New XAttribute("id", id), New XAttribute("class", cls), New XAttribute("category", category),
                              New XAttribute("name", name), New XAttribute("level", 10), New XAttribute("box", box), New XAttribute("materials", materials), more)
        ' The location attribute is named after its kind, either "curve" or "point", and holds the
        ' coordinate list.
        If locationKind IsNot Nothing Then e.Add(New XAttribute(locationKind, location))
        Return e
    End Function

    ''' <summary>Writes a model with two levels, two materials, one view and the given elements.</summary>
    Public Function Model(folder As String, name As String, ParamArray elements As XElement()) As String
        Dim file = Path.Combine(folder, name & ".rvt")
        ' Call is needed because a VB statement cannot begin with a New expression. The file is
        ' XML even though it is named .rvt.
        Call New XDocument(New XElement("Model",
            New XElement("Level", New XAttribute("id", 10), New XAttribute("name", "Level 1")),
            New XElement("Level", New XAttribute("id", 11), New XAttribute("name", "Level 2")),
            New XElement("Material", New XAttribute("id", 20), New XAttribute("name", "Concrete")),
            New XElement("Material", New XAttribute("id", 21), New XAttribute("name", "Steel")),
            elements,
            New XElement("View", New XAttribute("id", 1), New XAttribute("name", "Level 1")))).Save(file)
        Return file
    End Function

    ''' <summary>A saved model's "Delta Status" of each element, by id.</summary>
    Public Function DeltaStatus(model As String) As Dictionary(Of String, String)
        ' ToDictionary throws on a repeated id. An element with no "Delta Status" parameter maps
        ' to Nothing.
        Return XDocument.Load(model).Root.Elements("Element").ToDictionary(
            Function(e) e.@id, Function(e) e.Elements("Parameter").Where(Function(p) p.@name = "Delta Status").Select(Function(p) p.@value).FirstOrDefault())
    End Function

    ' ---- The Change Manager as a user runs it ----

    ''' <summary>
    ''' Runs the Change Manager on current and previous models as a user does in demo mode, accepting
    ''' the comparison project's name that it offers; gives the difference workbook's path.
    ''' </summary>
    Public Function Compare(user As User, current As String, previous As String, Optional tolerance As String = "10",
                            Optional materials As Boolean = False) As String
        ' An empty "Template" model is written beside the current one, replacing any earlier file
        ' of that name.
        Dim template = Model(Path.GetDirectoryName(current), "Template")
        ' The steps follow the order in which the forms appear: frmInfo left through Button2, a
        ' message box answered OK, frmOpenDocs filled and confirmed through Button3, and then a
        ' file dialog that keeps the offered name.
        user.Answer("frmInfo", Sub(f) CType(f, frmInfo).Button2.PerformClick()).Msg("OK").
            Answer("frmOpenDocs", Sub(f)
                                      Dim d = CType(f, frmOpenDocs)
                                      d.txtCurMod.Text = current
                                      d.txtPrevMod.Text = previous
                                      d.txtTemplate.Text = template
                                      d.txtTolerance.Text = tolerance
                                      d.cbMaterials.Checked = materials
                                      d.Button3.PerformClick()
                                  End Sub).File(Nothing)
        ' Run returns only after every modal form has been answered by the timer on this same
        ' thread.
        Run(New cmdChangeManager(), current)
        ' XLSPath is read only after Run returns, so it holds the value that run left.
        Return XLSPath
    End Function

    ''' <summary>Column A and another (B unless named) of each row under the header of a sheet of a saved workbook.</summary>
    Public Function Rows(workbook As String, sheet As String, Optional column As Integer = 2) As List(Of String())
        ' Skip(1) drops the header. RowsUsed leaves out empty rows, and GetString gives "" for an
        ' empty cell. ToList builds the list before Using disposes the workbook.
        Using wbk As New XLWorkbook(workbook)
            Return wbk.Worksheet(sheet).RowsUsed().Skip(1).Select(Function(r) {r.Cell(1).GetString(), r.Cell(column).GetString()}).ToList()
        End Using
    End Function

    Public Function Ids(workbook As String, sheet As String) As String()
        ' Takes the first column of each row, the element id.
        Return Rows(workbook, sheet).Select(Function(r) r(0)).ToArray()
    End Function
End Module
