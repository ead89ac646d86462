' Stand-in for the Autodesk Revit API (not Autodesk's code): UI side, command attributes, and
' namespaces the add-in imports. What a Revit user would see is printed as a "Revit: ..." line.
Imports System.IO
Imports Autodesk.Revit.DB

Namespace Autodesk.Revit.UI

    Public Enum Result
        Failed = -1
        Succeeded = 0
        Cancelled = 1
    End Enum

    Public Interface IExternalCommand
        Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result
    End Interface

    Public Class ExternalCommandData
        ''' <summary>Made by the host (and tests) for the running Revit session.</summary>
        Public Sub New(application As UIApplication)
            Me.Application = application
        End Sub
        Public ReadOnly Property Application As UIApplication
    End Class

    Public Class UIApplication
        Public Sub New(revitApp As ApplicationServices.Application)
            Application = revitApp
        End Sub

        Public ReadOnly Property Application As ApplicationServices.Application

        Public ReadOnly Property ActiveUIDocument As UIDocument
            Get
                Dim d = Application.ActiveDocument
                Return If(d Is Nothing, Nothing, d.UIDoc)
            End Get
        End Property

        Public Function OpenAndActivateDocument(fileName As String) As UIDocument
            Dim full = FullPath(fileName)
            Dim d = Application.UIOpen.FirstOrDefault(Function(o) FullPath(o.PathText) = full)
            If d Is Nothing Then
                d = Document.Load(Application, fileName)
                Application.UIOpen.Add(d)
            End If
            If Application.ActiveDocument IsNot d Then
                Application.ActiveDocument = d
                Console.WriteLine("Revit: active document " & d.PathText)
            End If
            Return d.UIDoc
        End Function

        Private Shared Function FullPath(p As String) As String
            Try
                Return Path.GetFullPath(p)
            Catch
                Return p
            End Try
        End Function
    End Class

    Public Class UIDocument
        Friend Sub New(doc As Document)
            Document = doc
            Selection = New Global.Autodesk.Revit.UI.Selection.Selection(doc)
        End Sub

        Public ReadOnly Property Document As Document
        Public ReadOnly Property Selection As Global.Autodesk.Revit.UI.Selection.Selection

        Public ReadOnly Property ActiveView As View
            Get
                Return Document.ActiveView
            End Get
        End Property

        Public Sub ShowElements(elementId As ElementId)
            If Document.GetElement(elementId) Is Nothing Then Throw New ArgumentException("The element is not in this document.")
            Console.WriteLine("Revit: shown " & elementId.ToString() & " in " & Document.PathText)
        End Sub

        Public Function GetOpenUIViews() As IList(Of UIView)
            If Not Document.Application.UIOpen.Contains(Document) Then Throw New InvalidOperationException("The document is closed.")
            ' Wraps every View element of the document in a UIView. Revit returns only the views
            ' that have an open window in the user interface.
            Return Document.Elements.OfType(Of View)().Select(Function(v) New UIView(v)).ToList()
        End Function
    End Class

    Public Class UIView
        Private ReadOnly view As View
        Friend Sub New(v As View)
            view = v
        End Sub
        Public Sub ZoomToFit()
            ' This only prints a line and leaves the view unchanged. Revit zooms the view so that
            ' its contents fit the window.
            Console.WriteLine("Revit: zoomed " & view.Name & " in " & view.Doc.PathText)
        End Sub
    End Class

End Namespace

Namespace Autodesk.Revit.UI.Selection
    Public Class Selection
        Private ReadOnly doc As Document
        Friend Sub New(d As Document)
            doc = d
        End Sub
        Public Sub SetElementIds(elementIds As ICollection(Of ElementId))
            For Each id In elementIds
                If id Is Nothing OrElse doc.GetElement(id) Is Nothing Then Throw New ArgumentException("An element id is not an element of this document.", NameOf(elementIds))
            Next
            Console.WriteLine("Revit: selected " & String.Join(",", elementIds.Select(Function(i) i.ToString())) & " in " & doc.PathText)
        End Sub
    End Class
End Namespace

Namespace Autodesk.Revit.Attributes
    Public Enum TransactionMode
        Manual = 1
    End Enum

    Public Enum RegenerationOption
        Manual = 1
    End Enum

    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class TransactionAttribute
        Inherits Attribute
        ''' <summary>
        ''' The mode argument is ignored and not stored, whereas Revit's TransactionAttribute keeps
        ''' it in its Mode property for the host to read.
        ''' </summary>
        Public Sub New(mode As TransactionMode)
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class RegenerationAttribute
        Inherits Attribute
        Public Sub New([option] As RegenerationOption)
        End Sub
    End Class
End Namespace

' Imported by the add-in but none of their types is used: a Friend type makes each namespace exist.
Namespace Autodesk.Revit.DB.Architecture
    Friend NotInheritable Class ArchitectureNamespace
    End Class
End Namespace

Namespace Autodesk.Revit.DB.Analysis
    Friend NotInheritable Class AnalysisNamespace
    End Class
End Namespace
