''' <summary>
''' The rules the comparison rests on, through whole Change Manager runs.
''' </summary>
Public Class ComparisonRulesTests

    <Fact>
    Public Sub SnapsValuesToTheToleranceComparesEdgeLengthsInOrderAndKeepsRemovedOnes()
        Settle()
        OnUiThread(
            Sub(output)
                Dim folder = NewFolder()
                ' Heights are in feet and read in millimetres: these are 3.3, 3.2 and 3.7 mm.
                ' Wall 103's height reads as no number: it can't be compared.
                Dim unreadable = Function()
                                     Dim w = Wall(103)
                                     Dim height = w.Elements("Parameter").Single(Function(p) p.@name = "Unconnected Height")
                                     height.SetAttributeValue("storage", "String")
                                     height.SetAttributeValue("value", "tall")
                                     Return w
                                 End Function
                Dim previous = Model(folder, "Previous", Wall(100, height:=3.3 / 304.8), Wall(101, height:=3.2 / 304.8), Wall(102), unreadable(),
                                     Column(300, box:="2,1,10"), Column(301, box:="2,1,10"))
                Dim current = Model(folder, "Current", Wall(100, height:=3.7 / 304.8), Wall(101, height:=3.3 / 304.8), unreadable(),
                                    Column(300, box:="1,2,10"), Column(301, box:="2.1,1,10"))

                Dim xlsx = Compare(New User(), current, previous, tolerance:="0.5")

                Assert.Equal({New String() {"100", "No Change"}, New String() {"101", "Mod: , Height"},
                              New String() {"102", "Removed Element, not present in this version"}}, Rows(xlsx, "Walls"))
                Assert.Equal({New String() {"300", "Mod: , Extended Geometry"}, New String() {"301", "No Change"}}, Rows(xlsx, "Structural Columns"))
                Assert.Equal({"102"}, Ids(xlsx, "Walls - Deleted"))
                ' The wall that could not be compared is listed on the Info sheet, by its row.
                Assert.StartsWith("Walls Line 3 - System.InvalidCastException", Rows(xlsx, "Info").Last()(0))
            End Sub)
    End Sub

    <Fact>
    Public Sub ComparesMaterialsOnlyWhenAsked()
        Settle()
        OnUiThread(
            Sub(output)
                For Each materials In {True, False}
                    Dim folder = NewFolder()
                    Dim previous = Model(folder, "Previous", Wall(100, materials:="20,21"), Wall(101, materials:="20"), Wall(102, materials:=""))
                    Dim current = Model(folder, "Current", Wall(100, materials:="20,21"), Wall(101, materials:="21"), Wall(102, materials:=""))

                    Dim xlsx = Compare(New User(), current, previous, materials:=materials)

                    Assert.Equal({New String() {"100", "No Change"}, New String() {"101", If(materials, "Mod: , Material", "No Change")},
                                  New String() {"102", "No Change"}}, Rows(xlsx, "Walls"))
                    ' The extraction of the current model, saved on the way: each material once, in order.
                    Assert.Equal(If(materials, {"|Concrete|Steel", "|Steel", ""}, {"N/A", "N/A", "N/A"}),
                                 Rows(Path.GetTempPath() & "Current Model.xlsx", "Walls 1", 7).Select(Function(r) r(1)))
                Next
            End Sub)
    End Sub
End Class
