' Stand-in for the WinForms Ribbon control library: only the members that the
' forms of this repository use. The ribbon is drawn as a MenuStrip holding every
' button of every panel of every tab; the styling members are plain properties.

Namespace System.Windows.Forms

    Public Enum RibbonOrbStyle
        Office_2010
    End Enum

    Public Enum RibbonTheme
        Blue
    End Enum

    Public Enum RibbonButtonStyle
        Normal
        DropDown
    End Enum

    ''' <summary>The ribbon: a strip across the top of its form.</summary>
    Public Class Ribbon
        Inherits MenuStrip

        Private ReadOnly _tabs As New List(Of RibbonTab)
        Private ReadOnly _orbDropDown As New RibbonOrbDropDown

        Public Property CaptionBarVisible As Boolean = True
        Public Property Minimized As Boolean
        Public Property OrbImage As Image
        Public Property OrbStyle As RibbonOrbStyle
        Public Property OrbVisible As Boolean = True
        Public Property RibbonTabFont As Font
        Public Property TabsMargin As Padding
        Public Property ThemeColor As RibbonTheme

        Public ReadOnly Property OrbDropDown As RibbonOrbDropDown
            Get
                Return _orbDropDown
            End Get
        End Property

        Public ReadOnly Property Tabs As List(Of RibbonTab)
            Get
                Return _tabs
            End Get
        End Property

        ' The designer adds tabs before it fills them, so the strip is (re)built
        ' once the ribbon is placed on its form and again when its handle is created.
        Protected Overrides Sub OnParentChanged(e As EventArgs)
            BuildStrip()
            MyBase.OnParentChanged(e)
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            BuildStrip()
            MyBase.OnHandleCreated(e)
        End Sub

        Private Sub BuildStrip()
            SuspendLayout()
            Items.Clear()
            For Each tab As RibbonTab In _tabs
                For Each panel As RibbonPanel In tab.Panels
                    If Items.Count > 0 Then Items.Add(New ToolStripSeparator())
                    For Each item As ToolStripItem In panel.Items
                        Items.Add(item)
                    Next
                Next
            Next
            ResumeLayout(True)
        End Sub
    End Class

    ''' <summary>The application-menu drop-down of the ribbon (not shown).</summary>
    Public Class RibbonOrbDropDown
        Public Property BorderRoundness As Integer
        Public Property Location As Point
        Public Property Name As String
        Public Property Size As Size
        Public Property TabIndex As Integer
    End Class

    Public Class RibbonTab
        Private ReadOnly _panels As New List(Of RibbonPanel)

        Public Property Text As String

        Public ReadOnly Property Panels As List(Of RibbonPanel)
            Get
                Return _panels
            End Get
        End Property
    End Class

    Public Class RibbonPanel
        Private ReadOnly _items As New List(Of ToolStripItem)

        Public Property Text As String
        Public Property ButtonMoreVisible As Boolean = True

        Public ReadOnly Property Items As List(Of ToolStripItem)
            Get
                Return _items
            End Get
        End Property
    End Class

    ''' <summary>A ribbon button: Text and Image shown, image above the text.
    ''' Click, CheckOnClick/Checked and DropDownItems come from ToolStripMenuItem.</summary>
    Public Class RibbonButton
        Inherits ToolStripMenuItem

        Public Sub New()
            MyBase.New()
            ShowAsRibbonButton()
        End Sub

        Public Sub New(text As String)
            MyBase.New(text)
            ShowAsRibbonButton()
        End Sub

        Private Sub ShowAsRibbonButton()
            DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            TextImageRelation = TextImageRelation.ImageAboveText
            ImageScaling = ToolStripItemImageScaling.None
        End Sub

        Public Property SmallImage As Image
        Public Property Style As RibbonButtonStyle
    End Class

    Public Class RibbonSeparator
        Inherits ToolStripSeparator
    End Class

End Namespace
