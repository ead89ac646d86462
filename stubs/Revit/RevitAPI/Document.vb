' Stand-in for the Autodesk Revit API (not Autodesk's code): documents kept as plain XML model
' files (<Model> with <Level>, <Material>, <Element>, <Binding>, <Link> and <View> children),
' collectors, views, categories, shared parameters, bindings, links and transactions.
Imports System.IO
Imports System.Text
Imports System.Xml

Namespace Autodesk.Revit.DB

    ''' <summary>
    ''' Reads a plain XML model into a Document. Load builds typed elements, bindings and links from
    ''' the file. It adds a view named after the first level when the file has none, then gives
    ''' every bound parameter to the elements of its categories. Model changes go through Modifying,
    ''' so they fail while no Transaction is open, and Close(True) writes everything back to the
    ''' opened path.
    ''' </summary>
    Public Class Document
        Friend ReadOnly PathText As String
        Friend ReadOnly Elements As New List(Of Element)
        Friend ReadOnly Bindings As New Dictionary(Of String, List(Of String))
        Friend ReadOnly Links As New List(Of String)
        Friend ReadOnly LinkTypeIds As New HashSet(Of Integer)
        Friend ReadOnly UIDoc As UI.UIDocument
        Friend OpenTransaction As Transaction
        Private nextId As Integer = 1

        Private Sub New(app As ApplicationServices.Application, path As String)
            Application = app : PathText = path
            Settings = New Settings()
            ParameterBindings = New BindingMap(Me)
            UIDoc = New UI.UIDocument(Me)
        End Sub

        Friend Shared Function Load(app As ApplicationServices.Application, path As String) As Document
            Dim doc As New Document(app, path)
            Dim x As XDocument
            Using s = File.OpenRead(path)
                x = XDocument.Load(s)
            End Using
            For Each e In x.Root.Elements()
                Select Case e.Name.LocalName
                    Case "Level" : doc.Add(New Level(doc, e))
                    Case "Material" : doc.Add(New Material(doc, e))
                    Case "View" : doc.Add(New View(doc, e))
                    Case "Element"
                        Select Case e.@class
                            Case "Wall" : doc.Add(New Wall(doc, e))
                            Case "Floor" : doc.Add(New Floor(doc, e))
                            Case "FamilyInstance" : doc.Add(New FamilyInstance(doc, e))
                            Case Else : doc.Add(New Element(doc, e))
                        End Select
                    Case "Binding"
                        doc.Bindings(e.@name) = If(e.@categories, "").Split(";"c).Where(Function(c) c <> "").ToList()
                    Case "Link" : doc.Links.Add(e.@path)
                End Select
            Next
            If Not doc.Elements.OfType(Of View)().Any() Then
                Dim lvl = doc.Elements.OfType(Of Level)().FirstOrDefault()
                doc.Add(New View(doc, doc.NewId(), If(lvl Is Nothing, "Level 1", lvl.Name)))
            End If
            doc.ApplyBindings()
            Console.WriteLine("Revit: opened " & path)
            Return doc
        End Function

        Friend Sub Add(e As Element)
            Elements.Add(e)
            nextId = Math.Max(nextId, e.Id.IntegerValue + 1)
        End Sub

        Friend Function NewId() As Integer
            nextId += 1
            Return nextId - 1
        End Function

        Friend Sub ApplyBindings()
            For Each b In Bindings
                For Each e In Elements
                    If e.CategoryName IsNot Nothing AndAlso b.Value.Contains(e.CategoryName) AndAlso e.LookupParameter(b.Key) Is Nothing Then
                        e.Params.Add(New Parameter(Me, b.Key, StorageType.String, ""))
                    End If
                Next
            Next
        End Sub

        ''' <summary>Revit refuses a change to the model while no transaction of the document is open.</summary>
        Friend Sub Modifying()
            If OpenTransaction Is Nothing Then Throw New InvalidOperationException("Attempt to modify the model outside of transaction.")
        End Sub

        Friend Function Bind(name As String, cats As IEnumerable(Of String)) As Boolean
            Modifying()
            If Bindings.ContainsKey(name) Then Return False
            Bindings(name) = cats.Distinct().ToList()
            ApplyBindings()
            Return True
        End Function

        Private Sub Save()
            Dim root As New XElement("Model")
            For Each e In Elements.Where(Function(el) Not TypeOf el Is View) : root.Add(e.ToXml()) : Next
            For Each b In Bindings
                root.Add(New XElement("Binding", New XAttribute("name", b.Key), New XAttribute("categories", String.Join(";", b.Value))))
            Next
            For Each l In Links : root.Add(New XElement("Link", New XAttribute("path", l))) : Next
            For Each v In Elements.OfType(Of View)() : root.Add(v.ToXml()) : Next
            Using s = File.Create(PathText), w = XmlWriter.Create(s, New XmlWriterSettings With {.Indent = True, .Encoding = New UTF8Encoding(False)})
                Call New XDocument(New XDeclaration("1.0", "utf-8", Nothing), root).Save(w)
            End Using
        End Sub

        Public ReadOnly Property Application As ApplicationServices.Application
        Public ReadOnly Property Settings As Settings
        Public ReadOnly Property ParameterBindings As BindingMap

        Public ReadOnly Property ActiveView As View
            Get
                ' Revit gives the view active in its window; this stub gives the first view, which
                ' Load makes sure exists.
                Return Elements.OfType(Of View)().First()
            End Get
        End Property

        Public Function GetElement(id As ElementId) As Element
            If id Is Nothing Then Throw New ArgumentNullException(NameOf(id))
            Return Elements.FirstOrDefault(Function(e) e.Id.Equals(id))
        End Function

        ''' <summary>
        ''' Revit refuses to close the active document through this call; this stub closes it and
        ''' clears ActiveDocument.
        ''' </summary>
        Public Function Close(saveModified As Boolean) As Boolean
            If saveModified Then Save()
            Application.UIOpen.Remove(Me)
            If Application.ActiveDocument Is Me Then Application.ActiveDocument = Nothing
            Console.WriteLine("Revit: closed " & PathText & If(saveModified, " (saved)", " (not saved)"))
            Return True
        End Function
    End Class

    Public Class Settings
        Friend Sub New()
            Categories = New Categories()
        End Sub
        Public ReadOnly Property Categories As Categories
    End Class

    Public Class Category
        Friend Sub New(name As String, id As Integer)
            Me.Name = name : Me.Id = New ElementId(id)
        End Sub
        Public ReadOnly Property Name As String
        Public ReadOnly Property Id As ElementId
    End Class

    Public Class Categories
        Private ReadOnly items As New List(Of Category)

        Friend Sub New()
            ' Only these five categories exist here, so a lookup by any other name or id gives
            ' Nothing, while Revit holds every category.
            For Each c In {BuiltInCategory.OST_Walls, BuiltInCategory.OST_Floors, BuiltInCategory.OST_StructuralColumns, BuiltInCategory.OST_StructuralFraming, BuiltInCategory.OST_Columns}
                items.Add(New Category(NameFor(c), CInt(c)))
            Next
        End Sub

        Friend Shared Function NameFor(c As BuiltInCategory) As String
            Select Case c
                Case BuiltInCategory.OST_Walls : Return "Walls"
                Case BuiltInCategory.OST_Floors : Return "Floors"
                Case BuiltInCategory.OST_StructuralColumns : Return "Structural Columns"
                Case BuiltInCategory.OST_StructuralFraming : Return "Structural Framing"
                Case Else : Return "Columns"
            End Select
        End Function

        Friend Function FindById(id As ElementId) As Category
            Return items.FirstOrDefault(Function(c) c.Id.Equals(id))
        End Function

        Default Public ReadOnly Property Item(name As String) As Category
            Get
                Return items.FirstOrDefault(Function(c) c.Name = name)
            End Get
        End Property
    End Class

    Public Class CategorySet
        Friend ReadOnly Items As New List(Of Category)
        Friend Sub New()
        End Sub
        Public Function Insert(item As Category) As Boolean
            If item Is Nothing OrElse Items.Contains(item) Then Return False
            Items.Add(item)
            Return True
        End Function
    End Class

    Public MustInherit Class Binding
        Friend ReadOnly CategoryNames As List(Of String)
        Friend Sub New(cats As CategorySet)
            CategoryNames = cats.Items.Select(Function(c) c.Name).ToList()
        End Sub
    End Class

    Public Class InstanceBinding
        Inherits Binding
        Friend Sub New(cats As CategorySet)
            MyBase.New(cats)
        End Sub
    End Class

    Public Class TypeBinding
        Inherits Binding
        Friend Sub New(cats As CategorySet)
            MyBase.New(cats)
        End Sub
    End Class

    Public Class BindingMap
        Private ReadOnly doc As Document
        Friend Sub New(doc As Document)
            Me.doc = doc
        End Sub
        ''' <summary>
        ''' parameterGroup and whether the binding is an instance or a type binding are ignored;
        ''' only the definition name and the category names are kept.
        ''' </summary>
        Public Function Insert(key As Definition, item As Binding, parameterGroup As BuiltInParameterGroup) As Boolean
            Return doc.Bind(key.Name, item.CategoryNames)
        End Function
    End Class

    Public Class DefinitionFile
        Friend Sub New(groups As IEnumerable(Of DefinitionGroup))
            Me.Groups = groups.ToList().AsReadOnly()
        End Sub
        Public ReadOnly Property Groups As IEnumerable(Of DefinitionGroup)

        ' Revit's tab-separated shared parameter file; the *GROUP and *PARAM header lines name
        ' the columns of the GROUP and PARAM lines.
        Friend Shared Function Read(path As String) As DefinitionFile
            Dim headers As New Dictionary(Of String, String())
            Dim groups As New Dictionary(Of String, List(Of Definition))
            Dim params As New List(Of Dictionary(Of String, String))
            For Each line In File.ReadAllLines(path)
                Dim cols = line.TrimEnd(ChrW(13)).Split(ControlChars.Tab)
                If cols(0).StartsWith("*") Then headers(cols(0).Substring(1)) = cols : Continue For
                If Not headers.ContainsKey(cols(0)) Then Continue For
                Dim h = headers(cols(0)), row As New Dictionary(Of String, String)
                For i = 1 To Math.Min(cols.Length, h.Length) - 1 : row(h(i)) = cols(i) : Next
                If cols(0) = "GROUP" Then groups(row("ID")) = New List(Of Definition)
                If cols(0) = "PARAM" Then params.Add(row)
            Next
            For Each p In params
                If groups.ContainsKey(p("GROUP")) Then groups(p("GROUP")).Add(New ExternalDefinition(p("NAME")))
            Next
            Return New DefinitionFile(groups.Values.Select(Function(g) New DefinitionGroup(g)))
        End Function
    End Class

    Public Class DefinitionGroup
        Friend Sub New(defs As IEnumerable(Of Definition))
            Definitions = defs.ToList().AsReadOnly()
        End Sub
        Public ReadOnly Property Definitions As IEnumerable(Of Definition)
    End Class

    ''' <summary>At most one open transaction per document: Revit refuses to start a second or to commit one that is not open.</summary>
    Public Class Transaction
        Private ReadOnly doc As Document
        Public Sub New(document As Document, name As String)
            doc = document
        End Sub
        Public Sub Start()
            If doc.OpenTransaction IsNot Nothing Then Throw New InvalidOperationException("Starting a new transaction is not permitted: another transaction is open in the document.")
            doc.OpenTransaction = Me
        End Sub
        Public Sub Commit()
            If doc.OpenTransaction IsNot Me Then Throw New InvalidOperationException("The transaction has not been started.")
            doc.OpenTransaction = Nothing
        End Sub
    End Class

    Public Class FilteredElementCollector
        Implements IEnumerable(Of Element)
        Private ReadOnly doc As Document
        Private items As List(Of Element)

        Public Sub New(document As Document)
            doc = document
            items = New List(Of Element)(document.Elements)
        End Sub
        Public Function OfClass(t As Type) As FilteredElementCollector
            items = items.Where(Function(e) t.IsInstanceOfType(e)).ToList()
            Return Me
        End Function
        Public Function OfCategory(category As BuiltInCategory) As FilteredElementCollector
            Dim n = Categories.NameFor(category)
            items = items.Where(Function(e) e.CategoryName = n).ToList()
            Return Me
        End Function
        Public Function UnionWith(other As FilteredElementCollector) As FilteredElementCollector
            items = doc.Elements.Where(Function(e) items.Contains(e) OrElse other.items.Contains(e)).ToList()
            Return Me
        End Function
        Public Function ToElements() As IList(Of Element)
            Return New List(Of Element)(items)
        End Function
        Public Function GetEnumerator() As IEnumerator(Of Element) Implements IEnumerable(Of Element).GetEnumerator
            Return items.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.GetEnumerator()
        End Function
    End Class

    Public Enum ViewDuplicateOption
        AsDependent = 1
    End Enum

    Public Class View
        Inherits Element
        Friend Sub New(doc As Document, x As XElement)
            MyBase.New(doc, x)
        End Sub
        Friend Sub New(doc As Document, id As Integer, name As String)
            MyBase.New(doc, id, name, "View")
        End Sub
        ''' <summary>
        ''' Always True in this stub, whereas Revit answers by the view's type and the option.
        ''' </summary>
        Public Function CanViewBeDuplicated(duplicateOption As ViewDuplicateOption) As Boolean
            Return True
        End Function
        ''' <summary>
        ''' duplicateOption is ignored; the copy is a plain view whose name counts the earlier
        ''' dependents.
        ''' </summary>
        Public Function Duplicate(duplicateOption As ViewDuplicateOption) As ElementId
            Doc.Modifying()
            Dim n = Doc.Elements.OfType(Of View)().Count(Function(v) v.Name.StartsWith(Name & " - Dependent ")) + 1
            Dim v2 As New View(Doc, Doc.NewId(), Name & " - Dependent " & n)
            Doc.Add(v2)
            Console.WriteLine("Revit: duplicated " & Name & " as dependent in " & Doc.PathText)
            Return v2.Id
        End Function
        ''' <summary>
        ''' Checks the category and prints, but ignores the settings and stores nothing, while Revit
        ''' applies the override to the view.
        ''' </summary>
        Public Sub SetCategoryOverrides(categoryId As ElementId, overrideGraphicSettings As OverrideGraphicSettings)
            Doc.Modifying()
            Dim cat = Doc.Settings.Categories.FindById(categoryId)
            If cat Is Nothing Then Throw New ArgumentException("categoryId is not a category of this document")
            Console.WriteLine("Revit: override " & cat.Name & " in " & Name)
        End Sub
    End Class

    Public Class OverrideGraphicSettings
        Friend SurfaceTransparency As Integer
        Public Function SetSurfaceTransparency(transparency As Integer) As OverrideGraphicSettings
            If transparency < 0 OrElse transparency > 100 Then Throw New ArgumentOutOfRangeException(NameOf(transparency))
            SurfaceTransparency = transparency
            Return Me
        End Function
    End Class

    Public Class ModelPath
        Friend ReadOnly Text As String
        Friend Sub New(text As String)
            Me.Text = text
        End Sub
    End Class

    Public NotInheritable Class ModelPathUtils
        Private Sub New()
        End Sub
        Public Shared Function ConvertUserVisiblePathToModelPath(strPath As String) As ModelPath
            Return New ModelPath(strPath)
        End Function
    End Class

    Public Class RevitLinkOptions
        Public Sub New(isRelative As Boolean)
        End Sub
    End Class

    Public Class RevitLinkLoadResult
        Friend Sub New(id As ElementId)
            ElementId = id
        End Sub
        Public ReadOnly Property ElementId As ElementId
    End Class

    Public NotInheritable Class RevitLinkType
        Private Sub New()
        End Sub
        ''' <summary>
        ''' options is ignored and the file at path is neither opened nor checked; only the path is
        ''' kept, for Save to write.
        ''' </summary>
        Public Shared Function Create(document As Document, path As ModelPath, options As RevitLinkOptions) As RevitLinkLoadResult
            document.Modifying()
            Dim id = document.NewId()
            document.LinkTypeIds.Add(id)
            document.Links.Add(path.Text)
            Console.WriteLine("Revit: linked " & path.Text & " in " & document.PathText)
            Return New RevitLinkLoadResult(New ElementId(id))
        End Function
    End Class

    Public NotInheritable Class RevitLinkInstance
        Private Sub New()
        End Sub
        ''' <summary>
        ''' Returns an object that joins no element list, while Revit adds a link instance element
        ''' to the model.
        ''' </summary>
        Public Shared Function Create(document As Document, revitLinkTypeId As ElementId) As RevitLinkInstance
            document.Modifying()
            If revitLinkTypeId Is Nothing OrElse Not document.LinkTypeIds.Contains(revitLinkTypeId.IntegerValue) Then
                Throw New ArgumentException("revitLinkTypeId is not a link type of this document")
            End If
            Return New RevitLinkInstance()
        End Function
    End Class

End Namespace

Namespace Autodesk.Revit.ApplicationServices
    Public Class Application
        Friend ActiveDocument As DB.Document
        Friend ReadOnly UIOpen As New List(Of DB.Document)

        Public Sub New()
        End Sub
        ''' <summary>
        ''' Read from the operating system account here; Revit gives the user name set in its own
        ''' options.
        ''' </summary>
        Public ReadOnly Property Username As String = Environment.UserName
        Public Property SharedParametersFilename As String = ""
        Public ReadOnly Property Create As New Creation.Application()

        Public Function OpenDocumentFile(fileName As String) As DB.Document
            Return DB.Document.Load(Me, fileName)
        End Function

        Public Function OpenSharedParameterFile() As DB.DefinitionFile
            If String.IsNullOrEmpty(SharedParametersFilename) OrElse Not File.Exists(SharedParametersFilename) Then Return Nothing
            Return DB.DefinitionFile.Read(SharedParametersFilename)
        End Function
    End Class
End Namespace

Namespace Autodesk.Revit.Creation
    Public Class Application
        Friend Sub New()
        End Sub
        Public Function NewCategorySet() As DB.CategorySet
            Return New DB.CategorySet()
        End Function
        Public Function NewTypeBinding(categorySet As DB.CategorySet) As DB.TypeBinding
            Return New DB.TypeBinding(categorySet)
        End Function
        Public Function NewInstanceBinding(categorySet As DB.CategorySet) As DB.InstanceBinding
            Return New DB.InstanceBinding(categorySet)
        End Function
    End Class
End Namespace
