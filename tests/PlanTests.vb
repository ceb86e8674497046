Imports Rhino.Collections
Imports Rhino.Geometry
Imports SpaceSyntaxDesign_GH
Imports Xunit

''' <summary>The jobs that read plans: NodeLinkGraph, NEWS_Graph, ALG, ForceDirectedDrawing, Relocate.</summary>
Public Class PlanTests
    ''' <summary>
    ''' These are the corners of a 10 by 5 rectangle, indices 0 to 3, plus a fifth point at (30,0,0)
    ''' that no link reaches.
    ''' </summary>
    Const Square As String = "g.P = (0,0,0) (10,0,0) (10,5,0) (0,5,0) (30,0,0)"

    <Fact>
    Public Sub NodeLinkGraphJoinsPointsByTheirLinks()
        ' The fifth link repeats the first in reverse and is dropped, so each corner keeps exactly
        ' two neighbours.
        Dim printed = Run("g = NodeLinkGraph", Square,
                          "g.L = (0,0,0)(10,0,0) (10,0,0)(10,5,0) (10,5,0)(0,5,0) (0,5,0)(0,0,0) (10,0,0)(0,0,0)",
                          "g.T = A B C D E", "g.A = 1 2 3 4 5", "g.S = 150")
        ' The isolated point 4 keeps an empty list, and the graph is still printed alongside the
        ' error.
        Assert.Contains("g.G = {0} 3 1 {1} 2 0 {2} 1 3 {3} 0 2 {4}", printed)
        Assert.Contains("g.GV = (0,0,0) (10,0,0) (10,5,0) (0,5,0) (30,0,0)", printed)
        ' Areas 1 to 5 come out as 10 to 50, and the colours step through the hues, one per space.
        Assert.Contains("g.Att = [A B C D E] [10 20 30 40 50] [#FFD400 #55FF00 #00FF80 #00AAFF #2B00FF]", printed)
        Assert.Contains(printed, Function(l) l.StartsWith("g: Error: There is an isolated point"))
        ' Labels are drawn at their points, including the isolated one.
        Assert.Contains("g: Draw3dText E Black (30,0,0) 2.01", printed)
    End Sub

    <Fact>
    Public Sub NodeLinkGraphRefusesACountMismatch()
        ' There are five points but only four labels.
        Dim printed = Run("g = NodeLinkGraph", Square, "g.L = (0,0,0)(10,0,0) (10,0,0)(10,5,0)", "g.T = A B C D")
        ' On a count mismatch, the graph is printed empty along with the error.
        Assert.Contains("g.G =", printed)
        Assert.Contains("g: Error: number of points and labels must be the same!", printed)
    End Sub

    <Fact>
    Public Sub NewsGraphAddsTheFourSidesOfThePlan()
        ' The second link ends at (18,0,0), which is not a given point; it lies inside the east
        ' side.
        Dim printed = Run("n = NEWS_Graph", "n.P = (0,0,0) (10,0,0)", "n.L = (0,0,0)(10,0,0) (10,0,0)(18,0,0)")
        ' Side centres lie midway across each side band: the east band, x 15 to 20, gives 17.5,
        ' and the north centre sits at y 12.5.
        Assert.Contains("n.GV = (0,0,0) (10,0,0) (5,12.5,0) (17.5,0,0) (-7.5,0,0) (5,-12.5,0)", printed)
        ' The link to (18,0,0) becomes the link 1-3, to E, and the four sides join in a ring
        ' N-E-S-W.
        Assert.Contains("n.G = {0} 1 {1} 3 0 {2} 3 4 {3} 1 2 5 {4} 5 2 {5} 3 4", printed)
        ' Side labels N, E, W and S follow the point indices, and the four sides are coloured
        ' black.
        Assert.Contains(printed, Function(l) l.StartsWith("n.Att = [0 1 N E W S] ") And l.EndsWith(" Black Black Black Black]"))
        Assert.Contains("n: Draw3dText E White (17.5,0,0) 3.125", printed)
        ' The east side is a trapezoid 30 long on its outer edge and 20 on its inner edge, 5 deep.
        Assert.Contains("n: DrawCurve (20,15,0)(15,10,0)(15,-10,0)(20,-15,0)(20,15,0) Black 1", printed)
        ' Each side's area is (30+20)/2*5 = 125.
        Assert.Equal(4, printed.Where(Function(l) l = "n: DrawBrepShaded Gray 125").Count)
    End Sub

    <Fact>
    Public Sub AxialLinesJoinWhereTheyCross()
        Dim printed = Run("a = ALG", "a.AL = (0,0,0)(10,0,0) (5,-5,0)(5,5,0) (20,0,0)(30,0,0)", "b = ALG", "b.AL = (0,0,0)(10,0,0)")
        Assert.Contains("a.G = {0} 1 {1} 0 {2}", printed)
        Assert.Contains("a.I = 2", printed)
        Assert.Contains("a: Remark: There are isolated axial line in your configuration with the indices mentioned in output I", printed)
        ' The isolated line is labelled at its midpoint, (25,0,0).
        Assert.Contains("a: Draw3dText 2 CadetBlue (25,0,0) 1", printed)
        ' A single line yields an empty graph.
        Assert.Contains("b.G =", printed)
    End Sub

    <Fact>
    Public Sub ForceDirectedDrawingRelaxesDisksUntilTheyTouch()
        ' Areas of 100 give disks of radius sqrt(100/π) ≈ 5.64. f runs, p is never activated, and
        ' z runs with attraction strength 0.
        Dim printed = Run("l = LOL", "l.T = a b", "l.A = 100 100", "l.C = Red Blue",
                          "f = ForceDirectedDrawing", "f.G = {0} 1 {1} 0", "f.GV = (0,0,0) (12,0,0)", "f.Att = l.Att", "f.Act = true",
                          "p = ForceDirectedDrawing", "p.G = {0} 1 {1} 0", "p.GV = (0,0,0) (12,0,0)", "p.Att = l.Att",
                          "z = ForceDirectedDrawing", "z.G = {0} 1 {1} 0", "z.GV = (0,0,0) (12,0,0)", "z.Att = l.Att", "z.Act = true", "z.St_Atr = 0")
        Dim relaxed As String() = printed.Single(Function(l) l.StartsWith("f.NGV = ")).Substring(8).Split(" "c)
        Dim x0 As Double = Double.Parse(relaxed(0).Trim("("c, ")"c).Split(","c)(0), Globalization.CultureInfo.InvariantCulture)
        Dim x1 As Double = Double.Parse(relaxed(1).Trim("("c, ")"c).Split(","c)(0), Globalization.CultureInfo.InvariantCulture)
        ' Relaxing ends with the centres 2*5.64 ≈ 11.28 apart, so the two disks just touch.
        Assert.Equal(2 * Math.Sqrt(100 / Math.PI), x1 - x0, 0.01)
        ' Both disks move by the same amount, so their midpoint stays at x = 6.
        Assert.Equal(6, (x0 + x1) / 2, 4)
        Assert.True(Integer.Parse(printed.Single(Function(l) l.StartsWith("f.Count = ")).Substring(10)) > 0)
        ' Without Act, the vertices pass through unchanged.
        Assert.Contains("p.NGV = (0,0,0) (12,0,0)", printed)
        ' A zero strength gives no force set, and the vertices stay where they are.
        Assert.Contains("z.NGV = (0,0,0) (12,0,0)", printed)
    End Sub

    <Fact>
    Public Sub RelocateMovesTheAverageOntoThePlane()
        ' r gives only an origin, t gives an origin with x and y axes, and o gives no plane at
        ' all.
        Dim printed = Run("r = Relocate", "r.V = (0,0,0) (2,0,0)", "r.BP = (5,5,0)",
                          "t = Relocate", "t.V = (0,0,0) (2,0,0)", "t.BP = (5,5,0)(0,1,0)(-1,0,0)",
                          "o = Relocate", "o.V = (0,0,0) (2,0,0)")
        ' The mean of the vertices, (1,0,0), moves onto (5,5,0), and the offsets of -1 and +1
        ' along x keep their size.
        Assert.Contains("r.ReloV = (4,5,0) (6,5,0)", printed)
        ' On t's plane the x axis is world y, so the offsets -1 and +1 land at (5,4,0) and
        ' (5,6,0).
        Assert.Contains("t.ReloV = (5,4,0) (5,6,0)", printed)
        ' With no plane given, the mean moves to the world origin.
        Assert.Contains("o.ReloV = (-1,0,0) (1,0,0)", printed)
    End Sub

    <Fact>
    Public Sub RepeatedLinksAreDroppedInEitherDirection()
        Dim a As New Point3d(0, 0, 0), b As New Point3d(10, 0, 0), c As New Point3d(10, 5, 0)
        ' The second link reverses the first, and the third starts only 0.0005 from a.
        Dim links As New List(Of Line) From {New Line(a, b), New Line(b, a), New Line(New Point3d(0.0005, 0, 0), b), New Line(b, c)}
        ' Only the first of each repeat is kept, in order, and a link counts as a repeat in either
        ' direction.
        Assert.Equal({New Line(a, b), New Line(b, c)}, New GraphFromLinks().CleanLinesUD(links))
        Assert.Equal({New Line(a, b), New Line(b, c)}, New NEWSGrpah().CleanLinesUD(links))
    End Sub

    <Fact>
    Public Sub EpsilonContainsTestsEachAxisStrictlyAgainstTheNearestPoint()
        Dim points As New Point3dList
        points.AddRange({New Point3d(0, 0, 0), New Point3d(10, 0, 0)})
        Dim graph As New GraphFromLinks()
        ' (10.0009, 0.0009) is within 0.001 of (10,0,0) on each axis.
        Assert.True(graph.EpsilonContains(points, New Point3d(10.0009, 0.0009, 0), 0.001))
        ' A difference of exactly 0.001 fails, because the comparison is strict.
        Assert.False(graph.EpsilonContains(points, New Point3d(10, 0.001, 0), 0.001))
        ' (5,0,0) is 5 away from both points.
        Assert.False(New NEWSGrpah().EpsilonContains(points, New Point3d(5, 0, 0), 0.001))
    End Sub

    <Fact>
    Public Sub LinksIntoASideEndAtItsCentreAndTheSidesFormARing()
        Dim news As New NEWSGrpah()
        Dim sides As List(Of Polyline) = Nothing, centres As List(Of Point3d) = Nothing
        ' Sides and centres come back through the arguments; centres(1) is the east side's centre.
        news.SketchBoxNEWS(New Rectangle3d(Plane.WorldXY, New Interval(-10, 10), New Interval(-10, 10)), sides, centres)
        ' One link leaves the east side, one enters it, one touches no side.
        Dim links As New List(Of Line) From {New Line(New Point3d(13, 0, 0), New Point3d(0, 0, 0)),
                                             New Line(New Point3d(0, 0, 0), New Point3d(14, 1, 0)),
                                             New Line(New Point3d(0, 0, 0), New Point3d(1, 0, 0))}
        news.GeoOrientEdges(links, sides)
        ' A link that starts in the east side is turned round: it keeps (0,0,0) as its start and
        ' ends at the east centre.
        Assert.Equal(centres(1), links(0).To)
        Assert.Equal(New Point3d(0, 0, 0), links(0).From)
        ' A link that ends in the east side is cut short at the east centre.
        Assert.Equal(centres(1), links(1).To)
        ' A link that touches no side is left as it is.
        Assert.Equal(New Point3d(1, 0, 0), links(2).To)
        ' Four links joining the side centres 0-1, 1-3, 3-2 and 2-0 are appended as a ring.
        Assert.Equal({New Line(centres(0), centres(1)), New Line(centres(1), centres(3)), New Line(centres(3), centres(2)), New Line(centres(2), centres(0))}, links.Skip(3))
        Dim untouched As New List(Of Line) From {New Line(New Point3d(13, 0, 0), New Point3d(0, 0, 0))}
        ' With only three sides given nothing changes, not even the link that starts in the east
        ' side.
        news.GeoOrientEdges(untouched, sides.Take(3).ToList)
        Assert.Equal({New Line(New Point3d(13, 0, 0), New Point3d(0, 0, 0))}, untouched)
    End Sub

    <Fact>
    Public Sub SpringsPullApartDisksAndOverlapsPushThemAway()
        Dim drawing As New CoinGraphDrawing()
        Dim graph As New List(Of List(Of Integer)) From {New List(Of Integer) From {1}, New List(Of Integer) From {0}, New List(Of Integer)}
        Dim areas As New List(Of Double) From {100 * Math.PI, 100 * Math.PI, 100 * Math.PI}
        ' Radii 10: disks 0 and 1 are 4 apart, disk 2 overlaps disk 0 by 5 and is not linked.
        Dim vertices As New List(Of Point3d) From {New Point3d(0, 0, 0), New Point3d(24, 0, 0), New Point3d(0, 15, 0)}
        ' Spring strength 0.25 times the gap of 4 between the linked disks gives a force of 1,
        ' pointing from disk 0 toward disk 1.
        Dim springs = drawing.SpringForce(graph, vertices, areas, 0.25)
        ' Unlinked disk 2 overlaps disk 0 by 5, and the push on disk 0 points away from it, along
        ' -y.
        Dim pushes = drawing.RepulsionForce(graph, vertices, areas, 1.4)
        Assert.Equal(New Vector3d(1, 0, 0), springs(0)(1))
        ' Spaces that are not linked get no spring force.
        Assert.Equal(New Vector3d(0, 0, 0), springs(0)(2))
        Assert.Equal(New Vector3d(0, -35, 0), pushes(0)(2))
        ' A disk has no push on itself.
        Assert.Equal(New Vector3d(0, 0, 0), pushes(0)(0))
        Dim moved As List(Of Point3d) = Nothing, repeat As Boolean
        ' Each vertex moves by the sum of its springs and pushes, so disk 0 goes from (0,0,0) by
        ' (1,0,0) + (0,-35,0). With forces this large against 0.001, repeat is set.
        drawing.Result_Force(vertices, springs, pushes, 0.001, moved, repeat)
        Assert.Equal(New Point3d(1, -35, 0), moved(0))
        Assert.True(repeat)
    End Sub
End Class
