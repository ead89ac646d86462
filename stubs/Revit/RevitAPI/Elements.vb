' Stand-in for the Autodesk Revit API (not Autodesk's code): elements, parameters, geometry and
' units, as read from the stand-in's XML model files (see Document.vb).
Imports System.Globalization
Imports Inv = System.Globalization.CultureInfo
Imports ST = Autodesk.Revit.DB.StorageType

Namespace Autodesk.Revit.DB

    ''' <summary>
    ''' Imitates Revit's elements, parameters and geometry as read from the XML model. The Element
    ''' constructor copies the XML attributes, parses id, level, materials, box and location, and
    ''' builds typed parameters. ToXml writes the attributes and parameters back for Document.Save.
    ''' Numbers are parsed and saved in the invariant culture, and saved doubles use round-trip
    ''' formatting.
    ''' </summary>
    Public Enum BuiltInCategory
        OST_Walls = -2000011
        OST_Floors = -2000032
        OST_Columns = -2000100
        OST_StructuralFraming = -2001320
        OST_StructuralColumns = -2001330
    End Enum

    Public Enum BuiltInParameterGroup
        PG_FAMILY_PARAM = -5000235
    End Enum

    Public Enum StorageType
        None = 0
        [Integer] = 1
        [Double] = 2
        [String] = 3
        ElementId = 4
    End Enum

    Public Enum DisplayUnitType
        DUT_MILLIMETERS = 2
        DUT_DECIMAL_FEET = 3
    End Enum

    Public Class ElementId
        Public Sub New(id As Integer)
            IntegerValue = id
        End Sub
        Public ReadOnly Property IntegerValue As Integer
        Public Overrides Function ToString() As String
            Return IntegerValue.ToString(Inv.InvariantCulture)
        End Function
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim o = TryCast(obj, ElementId)
            Return o IsNot Nothing AndAlso o.IntegerValue = IntegerValue
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return IntegerValue
        End Function
    End Class

    ''' <summary>
    ''' Has no members in this stub, unlike Revit's element collection.
    ''' </summary>
    Public Class ElementSet
    End Class

    Public Class Element
        Friend Doc As Document
        Friend Tag As String = "Element"
        Friend Attrs As New List(Of XAttribute)
        Friend CategoryName As String
        Friend Box As Double()
        Friend MaterialIdList As New List(Of ElementId)
        Friend Params As New List(Of Parameter)

        Friend Sub New(doc As Document, id As Integer, name As String, tag As String)
            Me.Doc = doc : Me.Id = New ElementId(id) : Me.Name = name : Me.Tag = tag
            Attrs.Add(New XAttribute("id", id))
            Attrs.Add(New XAttribute("name", name))
        End Sub

        Friend Sub New(doc As Document, x As XElement)
            Me.Doc = doc
            Tag = x.Name.LocalName
            For Each a In x.Attributes() : Attrs.Add(New XAttribute(a)) : Next
            Id = New ElementId(Integer.Parse(x.@id, Inv.InvariantCulture))
            If x.@name IsNot Nothing Then Name = x.@name
            CategoryName = x.@category
            If x.@level IsNot Nothing Then LevelId = New ElementId(Integer.Parse(x.@level, Inv.InvariantCulture))
            If x.@materials IsNot Nothing Then
                For Each m In x.@materials.Split(","c)
                    If m.Trim() <> "" Then MaterialIdList.Add(New ElementId(Integer.Parse(m.Trim(), Inv.InvariantCulture)))
                Next
            End If
            If x.@box IsNot Nothing Then Box = Nums(x.@box)
            If x.@point IsNot Nothing Then
                Location = New LocationPoint(Pt(Nums(x.@point), 0))
            ElseIf x.@curve IsNot Nothing Then
                Dim c = Nums(x.@curve)
                Location = New LocationCurve(New Curve(Pt(c, 0), Pt(c, 3)))
            End If
            For Each p In x.<Parameter>
                Dim storage = If(p.@storage Is Nothing, ST.String, CType([Enum].Parse(GetType(ST), p.@storage), ST))
                Params.Add(New Parameter(doc, p.@name, storage, Parameter.Parse(storage, If(p.@value, ""))))
            Next
        End Sub

        Friend Shared Function Nums(s As String) As Double()
            Return s.Split(","c).Select(Function(t) Double.Parse(t.Trim(), Inv.InvariantCulture)).ToArray()
        End Function
        Friend Shared Function Pt(n As Double(), i As Integer) As XYZ
            Return New XYZ(n(i), n(i + 1), n(i + 2))
        End Function

        Friend Function ToXml() As XElement
            Dim x As New XElement(Tag, Attrs)
            For Each p In Params
                x.Add(New XElement("Parameter", New XAttribute("name", p.Definition.Name),
                    New XAttribute("storage", p.StorageType.ToString()), New XAttribute("value", p.ValueText())))
            Next
            Return x
        End Function

        Public ReadOnly Property Id As ElementId
        Public ReadOnly Property Name As String = ""
        Public ReadOnly Property LevelId As New ElementId(-1)
        Public ReadOnly Property Location As Location
        Public ReadOnly Property Category As Category
            Get
                ' Gives Nothing for a category name outside the five that the stub's Categories
                ' holds.
                Return If(CategoryName Is Nothing, Nothing, Doc.Settings.Categories(CategoryName))
            End Get
        End Property
        Public ReadOnly Property Parameters As ParameterSet
            Get
                Return New ParameterSet(Params)
            End Get
        End Property
        Public Function LookupParameter(name As String) As Parameter
            Return Params.FirstOrDefault(Function(p) p.Definition.Name = name)
        End Function
        ''' <summary>
        ''' returnPaintMaterials is ignored; the ids listed in the XML are returned.
        ''' </summary>
        Public Function GetMaterialIds(returnPaintMaterials As Boolean) As ICollection(Of ElementId)
            Return New List(Of ElementId)(MaterialIdList)
        End Function
        ''' <summary>
        ''' options is ignored; an element with a box yields one Solid built from its three sizes,
        ''' and any other element yields an empty GeometryElement.
        ''' </summary>
        Public Function get_Geometry(options As Options) As GeometryElement
            Dim g As New GeometryElement
            If Box IsNot Nothing Then g.Items.Add(New Solid(Box(0), Box(1), Box(2)))
            Return g
        End Function
    End Class

    Public Class Wall
        Inherits Element
        Friend Sub New(doc As Document, x As XElement)
            MyBase.New(doc, x)
            If x.@width IsNot Nothing Then Width = Double.Parse(x.@width, Inv.InvariantCulture)
            ' A wall without an orientation attribute gets the zero vector here, whereas a Revit
            ' wall's orientation is a unit vector.
            Orientation = If(x.@orientation Is Nothing, New XYZ(0, 0, 0), Pt(Nums(x.@orientation), 0))
            If x.@structuralUsage IsNot Nothing Then StructuralUsage = CType([Enum].Parse(GetType([Structure].StructuralWallUsage), x.@structuralUsage), [Structure].StructuralWallUsage)
        End Sub
        Public ReadOnly Property Width As Double
        Public ReadOnly Property Orientation As XYZ
        Public ReadOnly Property StructuralUsage As [Structure].StructuralWallUsage
    End Class

    Public Class Floor
        Inherits Element
        Friend Sub New(doc As Document, x As XElement)
            MyBase.New(doc, x)
        End Sub
    End Class

    Public Class FamilyInstance
        Inherits Element
        Friend Sub New(doc As Document, x As XElement)
            MyBase.New(doc, x)
        End Sub
    End Class

    Public Class Level
        Inherits Element
        Friend Sub New(doc As Document, x As XElement)
            MyBase.New(doc, x)
        End Sub
    End Class

    Public Class Material
        Inherits Element
        Friend Sub New(doc As Document, x As XElement)
            MyBase.New(doc, x)
        End Sub
    End Class

    Public Class Definition
        Friend Sub New(name As String)
            Me.Name = name
        End Sub
        Public ReadOnly Property Name As String
    End Class

    Public Class ExternalDefinition
        Inherits Definition
        Friend Sub New(name As String)
            MyBase.New(name)
        End Sub
    End Class

    Public Class Parameter
        Private ReadOnly doc As Document
        Private value As Object

        Friend Sub New(doc As Document, name As String, storage As StorageType, value As Object)
            Me.doc = doc : Definition = New Definition(name) : StorageType = storage : Me.value = value
        End Sub

        Friend Shared Function Parse(storage As StorageType, text As String) As Object
            If text = "" AndAlso storage <> ST.String Then text = If(storage = ST.ElementId, "-1", "0")
            Select Case storage
                Case ST.Double : Return Double.Parse(text, Inv.InvariantCulture)
                Case ST.Integer : Return Integer.Parse(text, Inv.InvariantCulture)
                Case ST.ElementId : Return New ElementId(Integer.Parse(text, Inv.InvariantCulture))
                Case ST.String : Return text
                Case Else : Return Nothing
            End Select
        End Function

        Friend Function ValueText() As String
            Select Case StorageType
                Case ST.Double : Return CDbl(value).ToString("R", Inv.InvariantCulture)
                Case ST.Integer : Return CInt(value).ToString(Inv.InvariantCulture)
                Case ST.None : Return ""
                Case Else : Return If(value, "").ToString()
            End Select
        End Function

        Public ReadOnly Property Definition As Definition
        Public ReadOnly Property StorageType As StorageType

        ' The length parameters that the add-in reads. A metric project displays them in millimetres.
        Private Shared ReadOnly Lengths As String() = {"Unconnected Height", "Height Offset From Level", "Elevation at Top",
            "Elevation at Bottom", "Thickness", "Base Offset", "Top Offset", "Start Level Offset", "End Level Offset", "Length"}

        ''' <summary>
        ''' Revit formats every length by the project's units, but this stub converts feet to
        ''' millimetres only for the names in Lengths and prints other doubles in the current
        ''' culture with no unit. For example, Elevation at Top holding 1.0 reads 304.8.
        ''' </summary>
        Public Function AsValueString() As String
            Select Case StorageType
                Case ST.Double
                    If Lengths.Contains(Definition.Name) Then
                        Return UnitUtils.Convert(CDbl(value), DisplayUnitType.DUT_DECIMAL_FEET, DisplayUnitType.DUT_MILLIMETERS).ToString()
                    End If
                    Return CDbl(value).ToString()
                Case ST.Integer : Return CInt(value).ToString()
                Case ST.String : Return CStr(value)
                Case ST.ElementId
                    Dim e = doc.GetElement(CType(value, ElementId))
                    Return If(e Is Nothing, "None", e.Name)
                Case Else : Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' The parsed number is stored as given, with none of the conversion from display units
        ''' that Revit makes, so a length set as "300" then holds 300 feet.
        ''' </summary>
        Public Function SetValueString(valueString As String) As Boolean
            doc.Modifying()
            Select Case StorageType
                Case ST.Double
                    Dim d As Double
                    If valueString Is Nothing OrElse Not Double.TryParse(valueString, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.CurrentCulture, d) Then Return False
                    value = d
                    Return True
                Case ST.String
                    value = valueString
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Public Function [Set](value As Double) As Boolean
            Return Assign(ST.Double, value)
        End Function
        Public Function [Set](value As Integer) As Boolean
            Return Assign(ST.Integer, value)
        End Function
        Public Function [Set](value As String) As Boolean
            Return Assign(ST.String, value)
        End Function
        Public Function [Set](value As ElementId) As Boolean
            Return Assign(ST.ElementId, value)
        End Function
        Private Function Assign(storage As StorageType, v As Object) As Boolean
            doc.Modifying()
            If storage <> StorageType Then Return False
            value = v
            Return True
        End Function
    End Class

    Public Class ParameterSet
        Implements IEnumerable(Of Parameter)
        Private ReadOnly items As List(Of Parameter)
        Friend Sub New(params As IEnumerable(Of Parameter))
            items = New List(Of Parameter)(params)
        End Sub
        Public Function GetEnumerator() As IEnumerator(Of Parameter) Implements IEnumerable(Of Parameter).GetEnumerator
            Return items.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.GetEnumerator()
        End Function
    End Class

    Public Class Options
    End Class

    Public MustInherit Class GeometryObject
        Friend Sub New()
        End Sub
    End Class

    Public Class GeometryElement
        Inherits GeometryObject
        Implements IEnumerable(Of GeometryObject)
        Friend ReadOnly Items As New List(Of GeometryObject)
        Public Function GetEnumerator() As IEnumerator(Of GeometryObject) Implements IEnumerable(Of GeometryObject).GetEnumerator
            Return Items.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class Solid
        Inherits GeometryObject
        Friend Sub New(dx As Double, dy As Double, dz As Double)
            Faces = {dx * dy, dx * dy, dy * dz, dy * dz, dx * dz, dx * dz}.Select(Function(a) New Face(a)).ToList().AsReadOnly()
            Edges = {dx, dx, dx, dx, dy, dy, dy, dy, dz, dz, dz, dz}.Select(Function(l) New Edge(l)).ToList().AsReadOnly()
        End Sub
        Public ReadOnly Property Faces As IList(Of Face)
        Public ReadOnly Property Edges As IList(Of Edge)
    End Class

    Public Class Face
        Inherits GeometryObject
        Friend Sub New(area As Double)
            Me.Area = area
        End Sub
        Public ReadOnly Property Area As Double
    End Class

    Public Class Edge
        Inherits GeometryObject
        Friend Sub New(length As Double)
            ApproximateLength = length
        End Sub
        Public ReadOnly Property ApproximateLength As Double
    End Class

    Public Class XYZ
        Friend Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double
    End Class

    Public Class Location
        Friend Sub New()
        End Sub
    End Class

    Public Class LocationPoint
        Inherits Location
        Friend Sub New(p As XYZ)
            Point = p
        End Sub
        Public ReadOnly Property Point As XYZ
    End Class

    Public Class LocationCurve
        Inherits Location
        Friend Sub New(c As Curve)
            Curve = c
        End Sub
        Public ReadOnly Property Curve As Curve
    End Class

    Public Class Curve
        Private ReadOnly ends As XYZ()
        Friend Sub New(p0 As XYZ, p1 As XYZ)
            ends = {p0, p1}
        End Sub
        Public Function GetEndPoint(index As Integer) As XYZ
            If index < 0 OrElse index > 1 Then Throw New ArgumentOutOfRangeException(NameOf(index))
            Return ends(index)
        End Function
    End Class

    Public NotInheritable Class UnitUtils
        Private Sub New()
        End Sub
        ''' <summary>
        ''' Only feet and millimetres are known to this stub. For example, 2 feet to millimetres
        ''' gives 2 × 304.8 / 1 = 609.6.
        ''' </summary>
        Public Shared Function Convert(value As Double, currentDisplayUnit As DisplayUnitType, desiredDisplayUnit As DisplayUnitType) As Double
            If currentDisplayUnit = desiredDisplayUnit Then Return value
            Return value * Millimetres(currentDisplayUnit) / Millimetres(desiredDisplayUnit)
        End Function
        Private Shared Function Millimetres(u As DisplayUnitType) As Double
            Return If(u = DisplayUnitType.DUT_DECIMAL_FEET, 304.8, 1.0)
        End Function
    End Class

End Namespace

Namespace Autodesk.Revit.DB.[Structure]
    Public Enum StructuralWallUsage
        NonBearing = 0
        Bearing = 1
        Shear = 2
        Combined = 3
    End Enum
End Namespace
