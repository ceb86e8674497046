Imports Rhino.Geometry
Imports SpaceSyntaxDesign_GH
Imports Xunit

''' <summary>The drawing jobs: Dimensionless, JustifiedGraph, Pie.</summary>
Public Class DrawingTests
    Const House As String = "{0} 1 2 {1} 0 3 {2} 0 3 {3} 1 2 4 {4} 3"
    ''' <summary>
    ''' The shared setup has five spaces with areas 20, 10, 15, 5 and 3, the House depths from
    ''' Integration, and a JustifiedGraph j fed the graph, the depths and the attributes. Callers
    ''' add the viewpoint and the plane or scale.
    ''' </summary>
    Shared ReadOnly Spaces As String() = {"l = LOL", "l.T = Hall Kitchen Bed Bath Store", "l.A = 20 10 15 5 3", "l.C = Red Blue Green Yellow Gray",
                                          "i = Integration", "i.G = " & House, "j = JustifiedGraph", "j.G = " & House, "j.DT = i.DT", "j.Att = l.Att"}

    <Fact>
    Public Sub DimensionlessDrawsEachCellOnTheUnitGrid()
        ' There are three rooms: a 4x3 and a 6x3 side by side, and a 10x2 band across the top.
        Dim printed = Run("d = Dimensionless", "d.BP = (0,0,0)", "d.recV = (0,0,0) (4,0,0) (10,0,0) (0,3,0) (4,3,0) (10,3,0) (0,5,0) (10,5,0)",
                          "d.RFB = (0,0,0)(4,0,0)(4,3,0)(0,3,0)(0,0,0) (4,0,0)(10,0,0)(10,3,0)(4,3,0)(4,0,0) (0,3,0)(10,3,0)(10,5,0)(0,5,0)(0,3,0)",
                          "d.S = 1")
        ' The distinct x values 0, 4, 10 and y values 0, 3, 5 each become steps 0, 1, 2 of the S =
        ' 1 grid, so the top band spans two unit columns.
        Assert.Contains("d.DCells = (0,0,0)(1,0,0)(1,1,0)(0,1,0)(0,0,0) (1,0,0)(2,0,0)(2,1,0)(1,1,0)(1,0,0) (0,1,0)(2,1,0)(2,2,0)(0,2,0)(0,1,0)", printed)
    End Sub

    <Fact>
    Public Sub JustifiedGraphPutsEachSpaceOnItsDepthLevel()
        Dim printed = Run(Spaces.Concat({"j.VPI = 0", "j.S = 10"}).ToArray)
        ' Seen from space 0, the House depths reach 3, and each level label sits S = 10 higher in
        ' y than the one before.
        Assert.Equal({"j: Draw3dText ""Depth: 0"" Black (0,0,0) 1", "j: Draw3dText ""Depth: 1"" Black (0,10,0) 1",
                      "j: Draw3dText ""Depth: 2"" Black (0,20,0) 1", "j: Draw3dText ""Depth: 3"" Black (0,30,0) 1"},
                     printed.Where(Function(l) l.Contains("Depth")))
        Assert.Equal(160, printed.Where(Function(l) l.StartsWith("j: DrawCurve ")).Count)
        ' One of the 160 short pieces runs at level 3 from x = -20 to -19.5.
        Assert.Contains("j: DrawCurve (-20,30,0)(-19.5,30,0) Black 1", printed)
        ' Text height is half the radius of a disk with the space's area: sqrt(20/π)/2 = 1.2616
        ' for Hall.
        Assert.Contains("j: Draw3dText Hall White (0,0,0) 1.2616", printed)
        ' Kitchen and Bed share depth 1 and sit S apart, centred on x = 0.
        Assert.Contains("j: Draw3dText Kitchen White (-10,10,0) 0.8921", printed)
        Assert.Contains("j: Draw3dText Bed White (10,10,0) 1.0925", printed)
        Assert.Contains("j: Draw3dText Bath White (0,20,0) 0.6308", printed)
        Assert.Contains("j: Draw3dText Store White (0,30,0) 0.4886", printed)
        ' Each space's disk is shaded in its colour. Hall's disk area prints as 19.999 against its
        ' area of 20.
        Assert.Contains("j: DrawBrepShaded Red 19.999", printed)
        ' The single DrawLines call is expected to hold 10 lines, the same as the number of
        ' neighbour entries 2+2+2+3+1, with each link counted from both ends.
        Assert.Equal(10, Text.RegularExpressions.Regex.Matches(printed.Single(Function(l) l.StartsWith("j: DrawLines ")), "\)\(").Count)
    End Sub

    <Fact>
    Public Sub JustifiedGraphSeenFromAnotherSpaceOnAnotherPlane()
        ' Viewpoint 4, Store, becomes depth 0 at the plane's origin (100,0,0), and the levels rise
        ' from there.
        Dim printed = Run(Spaces.Concat({"j.VPI = 4", "j.P = (100,0,0)"}).ToArray)
        Assert.Contains("j: Draw3dText Store White (100,0,0) 0.4886", printed)
        ' Kitchen is two steps from Store, through space 3, so it sits at y = 20.
        Assert.Contains("j: Draw3dText Kitchen White (90,20,0) 0.8921", printed)
        Assert.Contains("j: Draw3dText Hall White (100,30,0) 1.2616", printed)
    End Sub

    <Fact>
    Public Sub JustifiedGraphWithoutAttributesLabelsByIndexAndRefusesAViewpointOutsideTheGraph()
        ' Take(9) leaves j without attributes, and k is given viewpoint 5 in a five-space graph.
        Dim printed = Run(Spaces.Take(9).Concat({"k = JustifiedGraph", "k.G = " & House, "k.DT = i.DT", "k.Att = l.Att", "k.VPI = 5"}).ToArray)
        ' Without attributes, a space is labelled by its index and drawn DarkSalmon with area
        ' 3.4905. Half that disk's radius gives the height 0.527.
        Assert.Contains("j: Draw3dText 3 White (0,20,0) 0.527", printed)
        Assert.Contains("j: DrawBrepShaded DarkSalmon 3.4905", printed)
        Assert.Contains("k: Error: The viewpoint index must be a node of the graph, and the depth table must have one branch per node.", printed)
    End Sub

    <Fact>
    Public Sub PieSlicesFollowTheAreas()
        ' p has radius 10, q moves the centre to (0,0,5) without a radius, and z gives radius 0.
        Dim printed = Run("l = LOL", "l.T = A B", "l.A = 1 3", "l.C = Red Blue", "p = Pie", "p.Att = l.Att", "p.R = 10", "q = Pie", "q.Att = l.Att", "q.P = (0,0,5)", "z = Pie", "z.Att = l.Att", "z.R = 0")
        ' Areas 1 and 3 take 0.25 and 0.75 of the disk of area π*10² ≈ 314.16. Each label sits at
        ' half the radius on the middle of its slice: 45° for A and 225° for B.
        Assert.Equal({"p: DrawBrepShaded Red 78.5358", "p: Draw3dText A White (3.5355,3.5355,0) 1",
                      "p: DrawBrepShaded Blue 235.6075", "p: Draw3dText B White (-3.5355,-3.5355,0) 1"}, printed.Where(Function(l) l.StartsWith("p: ")))
        ' q places the same labels, only at z = 5, so without R the radius is 10 as well.
        Assert.Contains("q: Draw3dText B White (-3.5355,-3.5355,5) 1", printed)
        Assert.Contains("q: DrawBrepShaded Blue 235.6075", printed)
        ' A radius of 0 stands for the default of 10.
        Assert.Contains("z: Draw3dText A White (3.5355,3.5355,0) 1", printed)
    End Sub

    <Fact>
    Public Sub DepthLevelsCollapseRepeatsInAscendingOrder()
        ' Only row 0, the viewpoint's row, matters here; it holds depths 0 2 1 1. The graph is
        ' four empty lists, one per space.
        Dim depthTable As New List(Of List(Of Integer)) From {New List(Of Integer) From {0, 2, 1, 1}, New List(Of Integer) From {1, 0, 1, 2},
                                                            New List(Of Integer) From {1, 1, 0, 1}, New List(Of Integer) From {2, 2, 1, 0}}
        Dim graph As New List(Of List(Of Integer)) From {New List(Of Integer), New List(Of Integer), New List(Of Integer), New List(Of Integer)}
        Dim levels As List(Of Integer) = Nothing, which As List(Of List(Of Integer)) = Nothing
        Dim drawing As New JustifiedGraph()
        drawing.OfDepth(graph, depthTable, 0, levels, which)
        ' The levels are the distinct depths in the row, sorted upward.
        Assert.Equal({0, 1, 2}, levels)
        ' Each level lists its spaces in index order, so depth 1 holds spaces 2 and 3.
        Assert.Equal({New List(Of Integer) From {0}, New List(Of Integer) From {2, 3}, New List(Of Integer) From {1}}, which)
        levels = Nothing
        ' Three depth rows for four spaces leave levels unset.
        drawing.OfDepth(graph, depthTable.Take(3).ToList, 0, levels, which)
        Assert.Null(levels)
    End Sub

    <Fact>
    Public Sub CellEdgesCutTheAxisIntoColumns()
        Dim cells As New List(Of Curve) From {New Polyline({New Point3d(0, 0, 0), New Point3d(4, 0, 0), New Point3d(4, 3, 0), New Point3d(0, 3, 0), New Point3d(0, 0, 0)}).ToNurbsCurve,
                                             New Polyline({New Point3d(4, 0, 0), New Point3d(10, 0, 0), New Point3d(10, 3, 0), New Point3d(4, 3, 0), New Point3d(4, 0, 0)}).ToNurbsCurve}
        Dim drawing As New DimensionLess()
        ' The cell edges at x = 0, 4 and 10 cut the axis from 0 to 10 into two columns.
        Dim midpoints As List(Of Point3d) = drawing.AxialVertices(New Line(New Point3d(0, 0, 0), New Point3d(10, 0, 0)), drawing.GetSegments(cells))
        Assert.Equal(2, midpoints.Count)
        ' Each returned point is the middle of a column: (0+4)/2 = 2 and (4+10)/2 = 7.
        Assert.Equal(2, midpoints(0).X, 0.000001)
        Assert.Equal(7, midpoints(1).X, 0.000001)
    End Sub

    <Fact>
    Public Sub TheSquareGridRunsRowByRow()
        ' The grid holds squares of side 2, three to a row and two rows, 6 in all.
        Dim grid As List(Of Curve) = New DimensionLess().SquareGrid(Plane.WorldXY, 2, 3, 2)
        Assert.Equal(6, grid.Count)
        ' Index 4 is the second square of the second row, starting at (2,2,0). Index 2 is the
        ' third square of the first row, at x = 4.
        Assert.Equal(New Point3d(2, 2, 0), grid(4).PointAtStart)
        Assert.Equal(New Point3d(4, 0, 0), grid(2).PointAtStart)
        ' On a plane turned a quarter, each square is drawn along the plane's axes too.
        Dim turned As List(Of Curve) = New DimensionLess().SquareGrid(New Plane(New Point3d(0, 0, 0), New Vector3d(0, 1, 0), New Vector3d(-1, 0, 0)), 2, 3, 2)
        ' On the turned plane, the x axis runs along world y, so the first edge of square 0 ends 2
        ' along it, at (0,2,0).
        Assert.Equal(New Point3d(0, 2, 0), turned(0).DuplicateSegments()(0).PointAtEnd)
        ' Square 1 starts at (0,2,0), and its second edge ends 2 further along the plane's y axis,
        ' at (-2,4,0).
        Assert.Equal(New Point3d(-2, 4, 0), turned(1).DuplicateSegments()(1).PointAtEnd)
    End Sub

    <Fact>
    Public Sub AreasBecomeRunningFractionsAndAZeroSumGivesZeros()
        Dim pie As New PieChart()
        ' Normalize divides by the sum 4, and Cumm keeps a running total: 0.25, then 1.
        Assert.Equal({0.25, 1.0}, pie.Cumm(pie.Normalize(New List(Of Double) From {1, 3})))
        ' A zero sum gives zeros instead of dividing by zero.
        Assert.Equal({0.0, 0.0}, pie.Normalize(New List(Of Double) From {0, 0}))
        ' An empty list gives Nothing.
        Assert.Null(pie.Cumm(New List(Of Double)))
    End Sub
End Class
